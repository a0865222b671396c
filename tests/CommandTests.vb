Imports System.IO
Imports LanmeDex

Public Class CommandTests

    <Fact>
    Sub DialAndHangupCommandsAreTakenAndDeleted()
        Dim sBase As String = NewBase()
        Dim oOut As New StringWriter
        ' Console output is captured because the telephone line reports each open, dial and drop
        ' there as a text line, and the asserts search that text.
        Console.SetOut(oOut)
        Dim f As frmStart = StartBar(sBase)
        Try
            SendCommand(sBase, "dial|07111234")
            ' The command is taken up later, so the test waits for the bar's text instead of
            ' checking it at once.
            Assert.True(WaitFor(Function() f.AnrufText.Text = "Wähle 07111234"))
            ' Tapi.Dial puts TAPI_Amt before the number, so "dial 007111234" expects the prefix
            ' "0" in this base: "0" & "07111234".
            Assert.Contains("dial 007111234", oOut.ToString())
            ' An empty row means the command was deleted once it had been carried out.
            Assert.Equal("", CommandRow(sBase, "cmd2Tapi.txt"))
            SendCommand(sBase, "hangup")
            Assert.True(WaitFor(Function() f.AnrufText.Text = "Lege auf ... "))
            ' HangUp drops the last dialled call, and its Drop prints "drop" followed by the
            ' call's ID.
            Assert.Contains("drop", oOut.ToString())
        Finally
            CloseBar(f)
        End Try
    End Sub

    <Fact>
    Sub CloseInDebugModeStays()
        Dim sBase As String = NewBase()
        Dim f As frmStart = StartBar(sBase, "|0|Debug")
        Try
            SendCommand(sBase, "close")
            ' The two-second wait gives the bar time to act on "close"; in Debug mode it neither
            ' hides nor removes the command.
            WaitFor(Function() False, 2)
            Assert.True(f.Visible)
            Assert.Equal("close", CommandRow(sBase, "cmd2Tapi.txt"))
            ' The first Delete finds the remaining row and reports True; the second finds none and
            ' reports False.
            Assert.True(New Tab_cmdTools(sBase & "Temp/").Delete("CmdName = 'cmd2Tapi.txt'"))
            Assert.False(New Tab_cmdTools(sBase & "Temp/").Delete("CmdName = 'cmd2Tapi.txt'"))
        Finally
            CloseBar(f)
        End Try
    End Sub

    <Fact>
    Sub ButtonsWriteCommandsForMainProgram()
        Dim sBase As String = NewBase()
        Dim f As frmStart = StartBar(sBase)
        Try
            f.btnOpenAdresse.PerformClick()
            ' Before any call there is no address to open, so nothing is written for the main
            ' program.
            Assert.Equal("", CommandRow(sBase, "cmd2hw.txt"))
            f.OnAnruf(5, "", "", "01701234567")
            f.btnOpenAdresse.PerformClick()
            ' The fields are the matched address's kind, number and object, the same that the
            ' FindAdresse tests get for this number.
            Assert.Equal("OpenAdr|Kunde|1001|Bad", CommandRow(sBase, "cmd2hw.txt"))
            f.btnTelefonListe.PerformClick()
            ' The list command carries three empty fields.
            Assert.Equal("OpenList|||", CommandRow(sBase, "cmd2hw.txt"))
        Finally
            CloseBar(f)
        End Try
    End Sub

    <Fact>
    Sub TestButtonOnlyInDebugModeLooksUpAndOpensAddress()
        Dim sBase As String = NewBase()
        Dim f As frmStart = StartBar(sBase)
        ' btnTest is hidden unless the start argument carries Debug.
        Assert.False(f.btnTest.Visible)
        CloseBar(f)
        f = StartBar(sBase, "|0|Debug")
        Try
            Assert.True(f.btnTest.Visible)
            ' The test button looks up 01701234567 and shows it like an incoming call, so the
            ' address button then has an address to open.
            f.btnTest.PerformClick()
            Assert.Matches("^01701234567 Müller, Stuttgart \d\d:\d\d$", f.AnrufText.Text)
            f.btnOpenAdresse.PerformClick()
            Assert.Equal("OpenAdr|Kunde|1001|Bad", CommandRow(sBase, "cmd2hw.txt"))
        Finally
            CloseBar(f)
        End Try
    End Sub

    <Fact>
    Sub TestanrufIsLoggedThroughAccessBranch()
        ' The base is set up for the Access branch of DB, so the reads and writes below go through
        ' OleDb connections.
        Dim sBase As String = NewBase(bAccess:=True)
        Dim f As frmStart = StartBar(sBase)
        Try
            ' Turned on so the test call is shown on the bar.
            cEinst.TAPI_AnrufeAnzeigen = True
            Dim t As New Tab_Tapi_telidx With {.Tel = "0301234", .Adressart = "Kunde", .AdressNr = 3, .AdressKurztext = "Bäckerei Brandt"}
            Assert.True(t.Insert())
            SendCommand(sBase, "Testanruf|0301234")
            Assert.True(WaitFor(Function() f.AnrufText.Text Like "0301234 Bäckerei Brandt ##:##"))
            Dim a As New Tab_Tapi_Anrufe
            ' The call is logged in Tapi_Anrufe as active, with the matched AdressNr and today's
            ' date, and its server row is flagged new.
            Assert.True(a.ReadByFilter("AnrufTel = '0301234' and CallActive = True"))
            Assert.Equal(3, a.AdressNr)
            Assert.Equal(Today, a.AnrufDatumZeit.Date)
            Assert.True(New Tab_Tapi_anrufeserver(a.ServerID).KzNeu)
            Assert.Equal("", CommandRow(sBase, "cmd2Tapi.txt"))
            ' The remaining asserts check that Insert, reading by ID and Update round-trip on this
            ' branch, with the generated ID read back.
            Dim s As New Tab_Tapi_anrufeserver With {.AnrufNr = "Zweiter"}
            Assert.True(s.Insert())
            Assert.Equal("Zweiter", New Tab_Tapi_anrufeserver(s.ID).AnrufNr)
            Dim m As New Tab_Mitarb With {.Nr = 8, .Matchcode = "KOCH"}
            Assert.True(m.Insert())
            m.Matchcode = "KOCH2"
            m.Buero = "Lager"
            Assert.True(m.Update())
            Dim r As New Tab_Mitarb(8)
            Assert.Equal("KOCH2 Lager", r.Matchcode & " " & r.Buero)
        Finally
            CloseBar(f)
        End Try
    End Sub
End Class
