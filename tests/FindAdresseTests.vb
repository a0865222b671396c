Imports LanmeDex

Public Class FindAdresseTests

    <Fact>
    Sub ExactCollectiveAndUnknownNumbers()
        Dim f As frmStart = StartBar(NewBase())
        Try
            Dim sAdressart As String = "", iAdressNr As Integer = 0, sObjekt As String = ""
            ' Test_FindAdresse returns the bar's text and hands back the matched address through
            ' its ByRef arguments.
            Assert.Matches("^01701234567 Müller, Stuttgart \d\d:\d\d$", Test_FindAdresse("01701234567", sAdressart, iAdressNr, sObjekt))
            Assert.Equal("Kunde 1001 Bad", sAdressart & " " & iAdressNr & " " & sObjekt)
            ' No row holds the full number, but dropping its last digits reaches a collective
            ' number; such a match is marked with "?".
            Assert.Matches("^07119876512 \? Schreinerei Weber ", Test_FindAdresse("07119876512", sAdressart, iAdressNr, sObjekt))
            ' No match at any length gives "unbekannt".
            Assert.Matches("^0301111111 unbekannt ", Test_FindAdresse("0301111111", sAdressart, iAdressNr, sObjekt))
        Finally
            CloseBar(f)
        End Try
    End Sub

    <Fact>
    Sub OptionsNormaliseAndRestrictTheLookup()
        Dim f As frmStart = StartBar(NewBase())
        Try
            ' Both the 0049 and the +49 forms are turned into the national form starting with 0
            ' before the lookup.
            f.OnAnruf(1, "", "", "00491701234567")
            Assert.StartsWith("01701234567 Müller", f.AnrufText.Text)
            f.OnAnruf(2, "", "", "+491701234567")
            Assert.StartsWith("01701234567 Müller", f.AnrufText.Text)
            cEinst.TAPI_Anruf_0049_enfernen = False
            cEinst.TAPI_Anruf_Fuehrende0Abschneiden = True
            ' With 0049 removal off and leading-zero cutting on, one of the two zeros is dropped:
            ' 001701234567 gives 01701234567.
            f.OnAnruf(3, "", "", "001701234567")
            Assert.StartsWith("01701234567 Müller", f.AnrufText.Text)
            ' Tapi_Genau stops FindAdresse from shortening the number, so the collective match of
            ' the first test is no longer found.
            cEinst.Tapi_Genau = True
            f.OnAnruf(4, "", "", "007119876512")
            Assert.StartsWith("07119876512 unbekannt", f.AnrufText.Text)
            Dim a As New Tab_Tapi_Anrufe
            Assert.True(a.ReadByFilter("CallID = 4"))
            ' The call row written for CallID 4 carries an empty Tel.
            Assert.Equal("", a.Tel)
        Finally
            CloseBar(f)
        End Try
    End Sub
End Class
