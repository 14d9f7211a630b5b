#!/usr/bin/env bash
# Builds the stand-ins and the example, starts the stand-ins (stubs/SqlServer on 127.0.0.1:1433 with a new
# stubs/SqlServer/datanorm.db, stubs/SmsGateway on https://sms.example and https://sqlhost.example),
# runs the command given, then stops the stand-ins. Run as root (port 443, /etc/hosts, certificates).
set -u
cd "$(dirname "$0")/.."
for p in stubs/SqlServer stubs/SmsGateway example; do
  dotnet build --nologo -v q "$p" >/dev/null || { dotnet build --nologo -v q "$p"; exit 1; }
done
bash stubs/SmsGateway/setup.sh || exit 1
rm -f stubs/SqlServer/datanorm.db stubs/SmsGateway/outbox.txt
mono stubs/SqlServer/bin/Debug/net48/SqlServer.exe stubs/SqlServer/datanorm.db src/Datanorm.sql & sql=$!
mono stubs/SmsGateway/bin/Debug/net48/SmsGateway.exe stubs/SmsGateway/accounts.txt stubs/SmsGateway/outbox.txt & sms=$!
trap 'kill $sql $sms 2>/dev/null' EXIT
for port in 1433 443; do
  for _ in $(seq 100); do (exec 3<>/dev/tcp/127.0.0.1/$port) 2>/dev/null && break; sleep 0.2; done
done
"$@"
