' BrinoTec's SMS procedures and SmsGatewayClient, against the SMS gateway stand-in that the README's
' test command starts (accounts in stubs/SmsGateway/accounts.txt, messages in its outbox file).
Public Class SmsTests

    Private Shared ReadOnly Ausgang As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../stubs/SmsGateway/outbox.txt")

    Private Shared Function Gesendet() As String()
        ' A missing outbox counts as no messages, so the length comparisons work before the first
        ' send.
        Return If(File.Exists(Ausgang), File.ReadAllLines(Ausgang), New String() {})
    End Function

    <Fact>
    Public Sub SmsLogin_RichtigesUndFalschesPasswort()
        Dim UserID As SqlInt32
        BrinoTec.SMS_Login("demo", "geheim", UserID)
        ' 4711 is the UserID the accounts file gives demo; a wrong password leaves the output null
        ' rather than raising an error.
        Assert.Equal(4711, UserID.Value)
        BrinoTec.SMS_Login("demo", "falsch", UserID)
        Assert.True(UserID.IsNull)
    End Sub

    <Fact>
    Public Sub SmsSend_GuteNachrichtGehtInsAusgangUndKostetGuthaben()
        Dim ws As New SmsGatewayClient
        Dim AnzGesendet, AnzGuthaben, rc As SqlInt32
        Dim FehlerTxt As SqlString
        ws.SMS_VerbindungsLog("demo", "geheim", AnzGesendet, AnzGuthaben, rc, FehlerTxt)
        Dim Vorher As Integer() = {AnzGesendet.Value, AnzGuthaben.Value}

        BrinoTec.SMS_Send("demo", "geheim", "+491701234567", "4711", "Lieferung ist da", rc, FehlerTxt)
        Assert.Equal(0, rc.Value)
        Assert.Equal("", FehlerTxt.Value)
        Assert.Equal("demo;4711;+491701234567;Lieferung ist da", Gesendet().Last())

        ws.SMS_VerbindungsLog("demo", "geheim", AnzGesendet, AnzGuthaben, rc, FehlerTxt)
        Assert.Equal({Vorher(0) + 1, Vorher(1) - 1, 0}, {AnzGesendet.Value, AnzGuthaben.Value, rc.Value})
    End Sub

    <Fact>
    Public Sub SmsSend_FalscheNummerWirdNichtGesendet()
        Dim rc As SqlInt32
        Dim FehlerTxt As SqlString
        Dim Vorher As Integer = Gesendet().Length
        BrinoTec.SMS_Send("demo", "geheim", "0170-ABC", "4711", "Hallo", rc, FehlerTxt)
        Assert.NotEqual(0, rc.Value)
        Assert.Contains("Telefonnummer", FehlerTxt.Value)
        Assert.Equal(Vorher, Gesendet().Length)
    End Sub

    <Fact>
    Public Sub VerbindungsLog_BeginEnd_FalscheAnmeldung()
        Dim ws As New SmsGatewayClient
        Dim AnzGesendet, AnzGuthaben, rc As SqlInt32
        Dim FehlerTxt As SqlString
        Dim Aufruf As IAsyncResult = ws.BeginSMS_VerbindungsLog("demo", "falsch", AnzGesendet, AnzGuthaben, rc, FehlerTxt, Nothing, Nothing)
        ws.EndSMS_VerbindungsLog(Aufruf, AnzGesendet, AnzGuthaben, rc, FehlerTxt)
        Assert.NotEqual(0, rc.Value)
        Assert.True(AnzGesendet.IsNull)
        Assert.False(FehlerTxt.IsNull OrElse FehlerTxt.Value = "")
    End Sub

End Class
