' Stand-in for SQL Server, not SQL Server itself: it speaks as much TDS 7.4 as System.Data.SqlClient
' needs (PRELOGIN without encryption, LOGIN7 for any user, SQL batches, sp_executesql) on 127.0.0.1
' and hands each statement to SQLite through Mono.Data.Sqlite; every answer comes from SQLite.
' Arguments: database file, schema file (run once on a new database file), port (1433).
Module SqlServer

    Private Db As SqliteConnection
    Private ReadOnly Sortierung() As Byte = {9, 4, &HD0, 0, 0} ' Latin1_General_CI_AS, code page 1252

    Sub Main(ByVal Args() As String)
        Dim Neu As Boolean = Not File.Exists(Args(0))
        Db = New SqliteConnection("Data Source=" & Args(0))
        Db.Open()
        If Neu Then
            Using Cmd As New SqliteCommand(File.ReadAllText(Args(1)), Db)
                Cmd.ExecuteNonQuery()
            End Using
        End If
        Dim Port As Integer = If(Args.Length > 2, CInt(Args(2)), 1433)
        Dim Listener As New TcpListener(IPAddress.Loopback, Port)
        Listener.Start()
        Console.WriteLine("SQL Server stand-in on 127.0.0.1:" & Port & ", database " & Args(0))
        Do
            Dim Client As TcpClient = Listener.AcceptTcpClient()
            Dim T As New Thread(Sub() Verbindung(Client))
            T.IsBackground = True
            T.Start()
        Loop
    End Sub

    Private Sub Verbindung(ByVal Client As TcpClient)
        Dim S As NetworkStream = Client.GetStream()
        Dim PaketGroesse As Integer = 4096
        Try
            Do
                Dim Typ As Byte
                Dim Daten() As Byte = LeseNachricht(S, Typ)
                If Daten Is Nothing Then Exit Do
                Dim Antwort As New MemoryStream
                Dim W As New BinaryWriter(Antwort)
                Select Case Typ
                    Case &H12 : PreLogin(W)
                    Case &H10 : PaketGroesse = Login(Daten, W)
                    Case &H1
                        Dim Pos As Integer = BitConverter.ToInt32(Daten, 0) ' ALL_HEADERS
                        Ausfuehren(Encoding.Unicode.GetString(Daten, Pos, Daten.Length - Pos), Nothing, W, False)
                    Case &H3 : Rpc(Daten, W)
                    Case &H6 : Done(W, &HFD, &H20, 0, 0) ' attention
                End Select
                Sende(S, Antwort.ToArray(), PaketGroesse)
            Loop
        Catch ex As IOException
        End Try
        Client.Close()
    End Sub

    Private Function LeseNachricht(ByVal S As Stream, ByRef Typ As Byte) As Byte()
        Dim Daten As New MemoryStream
        Dim Kopf(7) As Byte
        Do
            If Not Lese(S, Kopf) Then Return Nothing
            Typ = Kopf(0)
            Dim Teil(Kopf(2) * 256 + Kopf(3) - 9) As Byte
            If Not Lese(S, Teil) Then Return Nothing
            Daten.Write(Teil, 0, Teil.Length)
        Loop Until (Kopf(1) And 1) = 1
        Return Daten.ToArray()
    End Function

    Private Function Lese(ByVal S As Stream, ByVal Puffer() As Byte) As Boolean
        Dim Pos As Integer = 0
        While Pos < Puffer.Length
            Dim n As Integer = S.Read(Puffer, Pos, Puffer.Length - Pos)
            If n = 0 Then Return False
            Pos = Pos + n
        End While
        Return True
    End Function

    Private Sub Sende(ByVal S As Stream, ByVal Daten() As Byte, ByVal PaketGroesse As Integer)
        Dim Pos As Integer = 0
        Do
            Dim n As Integer = Math.Min(PaketGroesse - 8, Daten.Length - Pos)
            Dim Ende As Byte = If(Pos + n = Daten.Length, 1, 0)
            Dim Kopf() As Byte = {4, Ende, (n + 8) >> 8, (n + 8) And 255, 0, 0, 1, 0}
            S.Write(Kopf, 0, 8)
            S.Write(Daten, Pos, n)
            Pos = Pos + n
        Loop While Pos < Daten.Length
    End Sub

    ' Options VERSION, ENCRYPTION (not supported), INSTOPT and MARS, then their values.
    Private Sub PreLogin(ByVal W As BinaryWriter)
        W.Write(New Byte() {0, 0, 21, 0, 6, 1, 0, 27, 0, 1, 2, 0, 28, 0, 1, 4, 0, 29, 0, 1, &HFF})
        W.Write(New Byte() {11, 0, 0, 0, 0, 0, 2, 0, 0})
    End Sub

    Private Function Login(ByVal D() As Byte, ByVal W As BinaryWriter) As Integer
        Dim PaketGroesse As Integer = BitConverter.ToInt32(D, 8)
        ' The database name from LOGIN7 is echoed back as the current database without any check,
        ' so any Initial Catalog succeeds here, while SQL Server refuses a login whose initial
        ' database does not exist.
        Dim DbName As String = Encoding.Unicode.GetString(D, BitConverter.ToUInt16(D, 68), 2 * BitConverter.ToUInt16(D, 70))
        EnvChange(W, 1, If(DbName = "", "master", DbName))
        W.Write(CByte(&HE3))
        W.Write(CShort(8))
        W.Write(New Byte() {7, 5})
        W.Write(Sortierung)
        W.Write(CByte(0))
        Const Name As String = "SQL Server stand-in"
        W.Write(CByte(&HAD))
        W.Write(CShort(10 + 2 * Name.Length))
        W.Write(New Byte() {1, &H74, 0, 0, 4})
        BVarChar(W, Name)
        W.Write(New Byte() {11, 0, 0, 0})
        EnvChange(W, 4, PaketGroesse.ToString())
        Done(W, &HFD, 0, 0, 0)
        Return PaketGroesse
    End Function

    Private Sub EnvChange(ByVal W As BinaryWriter, ByVal Art As Byte, ByVal Wert As String)
        W.Write(CByte(&HE3))
        W.Write(CShort(3 + 2 * Wert.Length))
        W.Write(Art)
        BVarChar(W, Wert)
        W.Write(CByte(0))
    End Sub

    Private Sub BVarChar(ByVal W As BinaryWriter, ByVal Text As String)
        W.Write(CByte(Text.Length))
        W.Write(Encoding.Unicode.GetBytes(Text))
    End Sub

    Private Sub Done(ByVal W As BinaryWriter, ByVal Token As Byte, ByVal Status As Short, ByVal Befehl As Short, ByVal Anzahl As Long)
        W.Write(Token)
        W.Write(Status)
        W.Write(Befehl)
        W.Write(Anzahl)
    End Sub

    ' sp_executesql: the statement, the parameter declarations, then the parameters by name.
    Private Sub Rpc(ByVal D() As Byte, ByVal W As BinaryWriter)
        Dim Pos As Integer = BitConverter.ToInt32(D, 0)
        Dim NamensLaenge As Integer = BitConverter.ToUInt16(D, Pos)
        ' The procedure name or ID is skipped unread, so every RPC is run as sp_executesql
        ' whatever it names, where SQL Server would run the named procedure; the parameter
        ' declarations are ignored too.
        Pos = Pos + If(NamensLaenge = &HFFFF, 4, 2 + 2 * NamensLaenge) + 2
        Dim Werte As New List(Of Object)
        Dim Parameter As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        While Pos < D.Length
            Dim Name As String = Encoding.Unicode.GetString(D, Pos + 1, 2 * D(Pos))
            Pos = Pos + 2 + 2 * D(Pos)
            Dim Wert As Object = LeseWert(D, Pos)
            If Werte.Count < 2 Then Werte.Add(Wert) Else Parameter(Name) = Wert
        End While
        Ausfuehren(CStr(Werte(0)), Parameter, W, True)
    End Sub

    Private Function LeseWert(ByVal D() As Byte, ByRef Pos As Integer) As Object
        Dim Typ As Byte = D(Pos)
        Select Case Typ
            Case &H26, &H6D ' INTN, FLTN
                Dim n As Integer = D(Pos + 2)
                Pos = Pos + 3 + n
                Select Case If(Typ = &H6D, 0, n)
                    Case 0 : If n = 0 Then Return DBNull.Value Else Return If(n = 4, BitConverter.ToSingle(D, Pos - 4), BitConverter.ToDouble(D, Pos - 8))
                    Case 1 : Return D(Pos - 1)
                    Case 2 : Return BitConverter.ToInt16(D, Pos - 2)
                    Case 4 : Return BitConverter.ToInt32(D, Pos - 4)
                    Case Else : Return BitConverter.ToInt64(D, Pos - 8)
                End Select
            Case &HA7, &HAF, &HE7, &HEF ' BIGVARCHAR, BIGCHAR, NVARCHAR, NCHAR
                Dim Laenge As Integer = BitConverter.ToUInt16(D, Pos + 1)
                Pos = Pos + 8
                Dim Bytes As New MemoryStream
                If Laenge = &HFFFF Then ' PLP: total length, then chunks up to a chunk of length 0
                    If BitConverter.ToInt64(D, Pos) = -1 Then Pos = Pos + 8 : Return DBNull.Value
                    Pos = Pos + 8
                    Do
                        Dim Teil As Integer = BitConverter.ToInt32(D, Pos)
                        Bytes.Write(D, Pos + 4, Teil)
                        Pos = Pos + 4 + Teil
                        If Teil = 0 Then Exit Do
                    Loop
                Else
                    Laenge = BitConverter.ToUInt16(D, Pos)
                    If Laenge = &HFFFF Then Pos = Pos + 2 : Return DBNull.Value
                    Bytes.Write(D, Pos + 2, Laenge)
                    Pos = Pos + 2 + Laenge
                End If
                Return If(Typ < &HB0, Encoding.GetEncoding(1252), Encoding.Unicode).GetString(Bytes.ToArray())
            Case Else
                Throw New NotSupportedException("TDS type " & Typ & " is not supported by the stand-in.")
        End Select
    End Function

    ' SQLite lacks TRUNCATE, and its parameter names are bound as the statement spells them.
    Private Sub Ausfuehren(ByVal SQL As String, ByVal Parameter As Dictionary(Of String, Object), ByVal W As BinaryWriter, ByVal IstRpc As Boolean)
        Dim Token As Byte = If(IstRpc, &HFF, &HFD)
        SQL = Regex.Replace(SQL, "^\s*TRUNCATE\s+TABLE\s+", "DELETE FROM ", RegexOptions.IgnoreCase)
        Try
            SyncLock Db
                Using Cmd As New SqliteCommand(SQL, Db)
                    For Each M As Match In Regex.Matches(SQL, "@\w+")
                        If Parameter IsNot Nothing AndAlso Parameter.ContainsKey(M.Value) AndAlso Not Cmd.Parameters.Contains(M.Value) Then
                            Cmd.Parameters.AddWithValue(M.Value, Parameter(M.Value))
                        End If
                    Next
                    Using R As SqliteDataReader = Cmd.ExecuteReader()
                        Do
                            If R.FieldCount > 0 Then Ergebnis(R, W, Token)
                        Loop While R.NextResult()
                        Done(W, Token, If(R.RecordsAffected < 0, 0, &H10), 0, Math.Max(R.RecordsAffected, 0))
                    End Using
                End Using
            End SyncLock
        Catch ex As Exception
            Const Server As String = "stand-in"
            W.Write(CByte(&HAA))
            W.Write(CShort(14 + 2 * ex.Message.Length + 2 * Server.Length))
            ' Every failure is reported with error number 50000, state 1 and class 16 and SQLite's
            ' own message, whatever went wrong, whereas SQL Server sends the error's own number,
            ' so a caller testing SqlException.Number sees only 50000 here.
            W.Write(50000)
            W.Write(New Byte() {1, 16})
            W.Write(CShort(ex.Message.Length))
            W.Write(Encoding.Unicode.GetBytes(ex.Message))
            BVarChar(W, Server)
            W.Write(CByte(0))
            W.Write(1)
            Done(W, Token, 2, 0, 0)
        End Try
        If IstRpc Then
            W.Write(CByte(&H79))
            W.Write(0)
            Done(W, &HFE, 0, 0, 0)
        End If
    End Sub

    ' COLMETADATA, a ROW for each row and DONE; a column is int, float or nvarchar after its values,
    ' or after its declared type when it holds none.
    Private Sub Ergebnis(ByVal R As SqliteDataReader, ByVal W As BinaryWriter, ByVal Token As Byte)
        Dim Typen(R.FieldCount - 1) As Type
        Dim Zeilen As New List(Of Object())
        For i As Integer = 0 To R.FieldCount - 1
            Typen(i) = R.GetFieldType(i)
        Next
        While R.Read()
            Dim Zeile(R.FieldCount - 1) As Object
            R.GetValues(Zeile)
            Zeilen.Add(Zeile)
        End While
        W.Write(CByte(&H81))
        W.Write(CShort(R.FieldCount))
        For i As Integer = 0 To R.FieldCount - 1
            Dim Werte As New List(Of Type)
            For Each Zeile As Object() In Zeilen
                If Not IsDBNull(Zeile(i)) Then Werte.Add(Zeile(i).GetType())
            Next
            If Werte.Count = 0 Then Werte.Add(Typen(i))
            If Werte.TrueForAll(Function(T) T Is GetType(Long)) Then
                Typen(i) = GetType(Long)
            ElseIf Werte.TrueForAll(Function(T) T.IsPrimitive AndAlso T IsNot GetType(Double) AndAlso T IsNot GetType(Single)) Then
                Typen(i) = GetType(Integer)
            ElseIf Werte.TrueForAll(Function(T) T.IsPrimitive OrElse T Is GetType(Decimal)) Then
                Typen(i) = GetType(Double)
            Else
                Typen(i) = GetType(String)
            End If
            W.Write(0)
            W.Write(CShort(1))
            Select Case Typen(i)
                Case GetType(Long) : W.Write(New Byte() {&H26, 8})
                Case GetType(Integer) : W.Write(New Byte() {&H26, 4})
                Case GetType(Double) : W.Write(New Byte() {&H6D, 8})
                Case Else
                    ' Text columns are always declared nvarchar(4000) and their values are cut to
                    ' 4000 characters, whereas SQL Server returns an nvarchar(max) value whole.
                    W.Write(New Byte() {&HE7, &H40, &H1F})
                    W.Write(Sortierung)
            End Select
            BVarChar(W, R.GetName(i))
        Next
        For Each Zeile As Object() In Zeilen
            W.Write(CByte(&HD1))
            For i As Integer = 0 To R.FieldCount - 1
                Dim Wert As Object = Zeile(i)
                Select Case Typen(i)
                    Case GetType(Long) : If IsDBNull(Wert) Then W.Write(CByte(0)) Else W.Write(CByte(8)) : W.Write(CLng(Wert))
                    Case GetType(Integer) : If IsDBNull(Wert) Then W.Write(CByte(0)) Else W.Write(CByte(4)) : W.Write(CInt(Wert))
                    Case GetType(Double) : If IsDBNull(Wert) Then W.Write(CByte(0)) Else W.Write(CByte(8)) : W.Write(CDbl(Wert))
                    Case Else
                        If IsDBNull(Wert) Then
                            W.Write(CShort(-1))
                        Else
                            Dim Text As String = Left(Convert.ToString(Wert, CultureInfo.InvariantCulture), 4000)
                            W.Write(CShort(2 * Text.Length))
                            W.Write(Encoding.Unicode.GetBytes(Text))
                        End If
                End Select
            Next
        Next
        Done(W, Token, &H11, &HC1, Zeilen.Count)
    End Sub

End Module
