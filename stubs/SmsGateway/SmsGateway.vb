' Stand-in for the SMS gateway's SOAP endpoint, not the gateway itself: it answers SMS_Login,
' SMS_Send and SMS_VerbindungsLog (document/literal, wrapped, namespace http://sms.example/sql) over
' HTTPS on port 443, for https://sms.example/sql and https://sqlhost.example/sql (setup.sh maps both
' names to this machine and makes the certificate). Sent messages are appended to the outbox file.
' Arguments: accounts file (Benutzer;Passwort;UserID;Guthaben), outbox file.
Module SmsGateway

    Private Class Konto
        Public Passwort As String
        Public UserID As Integer
        Public Guthaben As Integer
        Public Gesendet As Integer
    End Class

    Private ReadOnly Konten As New Dictionary(Of String, Konto)
    Private Ausgang As String
    Private ReadOnly Xsi As XNamespace = "http://www.w3.org/2001/XMLSchema-instance"
    Private ReadOnly Soap As XNamespace = "http://schemas.xmlsoap.org/soap/envelope/"
    Private ReadOnly Sms As XNamespace = "http://sms.example/sql"
    Private ReadOnly Strom As XNamespace = "http://schemas.microsoft.com/sqlserver/2004/SOAP/types/SqlResultStream"

    Sub Main(ByVal Args() As String)
        For Each Zeile As String In File.ReadAllLines(Args(0))
            If Zeile.StartsWith("#") OrElse Zeile.Trim() = "" Then Continue For
            Dim F() As String = Zeile.Split(";"c)
            Konten(F(0)) = New Konto With {.Passwort = F(1), .UserID = CInt(F(2)), .Guthaben = CInt(F(3))}
        Next
        Ausgang = Args(1)
        Dim Listener As New HttpListener
        Listener.Prefixes.Add("https://*:443/")
        Listener.Start()
        Console.WriteLine("SMS gateway stand-in on https://sms.example/sql and https://sqlhost.example/sql")
        Do
            Antworten(Listener.GetContext())
        Loop
    End Sub

    Private Sub Antworten(ByVal K As HttpListenerContext)
        Dim Aufruf As XElement = XDocument.Load(K.Request.InputStream).Root.Element(Soap + "Body").Elements().First()
        Dim Wert = Function(Element As String) As String
                       Dim E As XElement = Aufruf.Element(Sms + Element)
                       Return If(E Is Nothing OrElse E.Attribute(Xsi + "nil") IsNot Nothing, Nothing, E.Value)
                   End Function
        Dim Konto As Konto = Nothing
        Dim Angemeldet As Boolean = Konten.TryGetValue(If(Wert("Username"), ""), Konto) AndAlso Konto.Passwort = Wert("Password")
        Dim rc As Integer = If(Angemeldet, 0, 1)
        Dim FehlerTxt As String = If(Angemeldet, "", "Anmeldung fehlgeschlagen: Benutzer oder Passwort falsch.")
        Dim Name As String = Aufruf.Name.LocalName
        Dim Ausgabe As New List(Of Object)
        Select Case Name
            Case "SMS_Login"
                Ausgabe.Add(Feld("UserID", If(Angemeldet, CObj(Konto.UserID), Nothing)))
            Case "SMS_Send"
                If Angemeldet AndAlso Not Regex.IsMatch(If(Wert("TelefonNr"), ""), "^\+?[0-9]+$") Then
                    rc = 2
                    FehlerTxt = "Ungültige Telefonnummer: " & Wert("TelefonNr")
                ElseIf Angemeldet AndAlso Konto.Guthaben < 1 Then
                    rc = 3
                    FehlerTxt = "Kein Guthaben mehr."
                ElseIf Angemeldet Then
                    File.AppendAllText(Ausgang, Wert("Username") & ";" & Wert("SenderNr") & ";" & Wert("TelefonNr") & ";" & Wert("Nachricht") & vbLf)
                    Konto.Guthaben = Konto.Guthaben - 1
                    Konto.Gesendet = Konto.Gesendet + 1
                End If
                Ausgabe.Add(Feld("rc", rc))
                Ausgabe.Add(Feld("FehlerTxt", FehlerTxt))
            Case "SMS_VerbindungsLog"
                Ausgabe.Add(Feld("AnzGesendet", If(Angemeldet, CObj(Konto.Gesendet), Nothing)))
                Ausgabe.Add(Feld("AnzGuthaben", If(Angemeldet, CObj(Konto.Guthaben), Nothing)))
                Ausgabe.Add(Feld("rc", rc))
                Ausgabe.Add(Feld("FehlerTxt", FehlerTxt))
        End Select
        Dim Antwort As New XDocument(New XElement(Soap + "Envelope", New XAttribute(XNamespace.Xmlns + "xsi", Xsi),
            New XElement(Soap + "Body", New XElement(Sms + (Name & "Response"),
                New XElement(Sms + (Name & "Result"), New XElement(Strom + "SqlResultCode", rc)), Ausgabe))))
        K.Response.ContentType = "text/xml; charset=utf-8"
        Dim Bytes() As Byte = New UTF8Encoding(False).GetBytes(Antwort.ToString(SaveOptions.DisableFormatting))
        K.Response.OutputStream.Write(Bytes, 0, Bytes.Length)
        K.Response.Close()
    End Sub

    Private Function Feld(ByVal Name As String, ByVal Inhalt As Object) As XElement
        If Inhalt Is Nothing Then Return New XElement(Sms + Name, New XAttribute(Xsi + "nil", "true"))
        Return New XElement(Sms + Name, Inhalt)
    End Function

End Module
