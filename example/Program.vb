' The host's part and no more: calls what SQL Server, or a caller of the library, would call.
'   import DATEI TRUNCATE CHECKONLY       New Datanorm(connection string from App.config), Einlesen
'   login USER PASSWORT                   BrinoTec.SMS_Login
'   send USER PASSWORT TELEFONNR SENDERNR NACHRICHT   BrinoTec.SMS_Send
'   log USER PASSWORT                     New SmsGatewayClient().SMS_VerbindungsLog
Module Program

    Function Main(ByVal Args() As String) As Integer
        Select Case If(Args.Length > 0, Args(0), "")
            Case "import"
                Dim D As New Datanorm(New SqlConnectionStringBuilder(ConfigurationManager.ConnectionStrings("Datanorm").ConnectionString))
                D.Truncate = CBool(Args(2))
                D.CheckOnly = CBool(Args(3))
                D.Einlesen(Args(1))
            Case "login"
                Dim UserID As SqlInt32
                BrinoTec.SMS_Login(Args(1), Args(2), UserID)
                Console.WriteLine("UserID: " & UserID.ToString())
            Case "send"
                Dim rc As SqlInt32
                Dim FehlerTxt As SqlString
                BrinoTec.SMS_Send(Args(1), Args(2), Args(3), Args(4), Args(5), rc, FehlerTxt)
                Console.WriteLine("rc: " & rc.ToString() & ", FehlerTxt: " & FehlerTxt.ToString())
            Case "log"
                Dim AnzGesendet, AnzGuthaben, rc As SqlInt32
                Dim FehlerTxt As SqlString
                Dim ws As New SmsGatewayClient
                ws.SMS_VerbindungsLog(Args(1), Args(2), AnzGesendet, AnzGuthaben, rc, FehlerTxt)
                Console.WriteLine("AnzGesendet: " & AnzGesendet.ToString() & ", AnzGuthaben: " & AnzGuthaben.ToString() &
                                  ", rc: " & rc.ToString() & ", FehlerTxt: " & FehlerTxt.ToString())
            Case Else
                Console.WriteLine("Aufruf: Example.exe import DATEI TRUNCATE CHECKONLY | login USER PASSWORT |" &
                                  " send USER PASSWORT TELEFONNR SENDERNR NACHRICHT | log USER PASSWORT")
                Return 1
        End Select
        Return 0
    End Function

End Module
