Imports System.IO
Imports LanmeDex

Public Class StartTests

    <Fact>
    Sub ProgramStartedFromCommandLineOpensLineAndWritesVersion()
        Dim sBase As String = NewBase()
        Dim sOut As New Text.StringBuilder
        ' The bar runs as a process of its own; its argument is the base folder followed by
        ' "||0|".
        Dim psi As New ProcessStartInfo("mono", """" & Path.Combine(ApplicationPath(), "LanmeDex.exe") & """ """ & sBase & "||0|""") With {
            .UseShellExecute = False, .RedirectStandardOutput = True}
        Using p As Process = Process.Start(psi)
            AddHandler p.OutputDataReceived, Sub(s, e)
                                                 SyncLock sOut
                                                     sOut.AppendLine(e.Data)
                                                 End SyncLock
                                             End Sub
            p.BeginOutputReadLine()
            ' The test process sets up its own cIniFile and dbHWINI so that Tab_INI can read what
            ' the started bar writes.
            cIniFile = New IniFile(sBase & "Handwerk/hw2000.ini")
            dbHWINI = New DB("HWINI")
            ' Both signs of a finished start are awaited: the line opened, printed under its
            ' default name, and TAPI_Version written to the options.
            Assert.True(WaitFor(Function() sOut.ToString().Contains("open PN Testleitung") And New Tab_INI("Optionen", "TAPI_Version").Wert <> ""))
            SendCommand(sBase, "close")
            ' The close command must end the program within ten seconds, and its command row is
            ' gone afterwards.
            Assert.True(p.WaitForExit(10000))
        End Using
        Assert.Equal("", CommandRow(sBase, "cmd2Tapi.txt"))
    End Sub

    <Fact>
    Sub StartReadsOptionsAndEmployee()
        ' The 2 in the start argument appears in the window title and in the name of the command
        ' file.
        Dim f As frmStart = StartBar(NewBase(), "|2|")
        Try
            Assert.Equal("PN TAPI (2)", f.Text)
            Assert.Equal("cmd2Tapi_2.txt", cEinst.sCmdName2Tapi)
            Assert.True(cEinst.TAPI_AnrufeAnzeigen)
            Assert.Equal("HUBER", cEinst.MitarbeiterMatchcode)
            Dim m As New Tab_Mitarb(7) With {.Matchcode = "HUBER2", .Buero = "Lager"}
            ' Name1 is not set here and keeps its stored value after Update.
            Assert.True(m.Update())
            Dim r As New Tab_Mitarb(7)
            Assert.Equal("HUBER2 Lager Anna Huber", r.Matchcode & " " & r.Buero & " " & r.Name1)
            ' The position comes from the stored options.
            Assert.Equal(New Point(200, 40), f.Location)
            Assert.Equal("Bereit", f.AnrufText.Text)
            ' Start writes the program's version into the options table.
            Assert.Equal(cEinst.Version, New Tab_INI("Optionen", "TAPI_Version").Wert)
        Finally
            CloseBar(f)
        End Try
    End Sub

    <Fact>
    Sub OptionenInitReadsChangedOptions()
        Dim sBase As String = NewBase()
        Dim f As frmStart = StartBar(sBase)
        Try
            Dim t As New Tab_INI("Optionen", "TAPI_Amt")
            ' The option is changed in the table only; the running bar picks it up after the
            ' OptionenInit command.
            t.Wert = "9"
            t.Update()
            SendCommand(sBase, "OptionenInit")
            Assert.True(WaitFor(Function() cEinst.TAPI_Amt = "9"))
            Assert.Equal("", CommandRow(sBase, "cmd2Tapi.txt"))
        Finally
            CloseBar(f)
        End Try
    End Sub

    <Fact>
    Sub MissingIniReadsNothing()
        Dim sBase As String = NewBase()
        ' Without hw2000.ini nothing is read: the options stay empty or 0 and the bar says it is
        ' not ready.
        File.Delete(sBase & "Handwerk/hw2000.ini")
        Dim f As frmStart = StartBar(sBase)
        Try
            Assert.False(cEinst.Teil1_OK)
            Assert.Equal("", cEinst.TAPI_Line)
            Assert.Equal(0, cEinst.TAPI_PosX)
            Assert.Equal("Nicht bereit", f.AnrufText.Text)
        Finally
            CloseBar(f)
        End Try
    End Sub

    <Fact>
    Sub ErrorLogAppendsAndRollsOverPast2MB()
        Dim sFile As String = Path.Combine(ApplicationPath(), "Error.txt")
        Dim sRolled As String = Path.Combine(ApplicationPath(), Format(Now, "yyyy-MM-dd") & "_Error.txt")
        File.Delete(sRolled)
        ' The log is made one byte over 2 MB: 2 * 1024 * 1024 + 1 = 2097153.
        File.WriteAllText(sFile, New String("x"c, 2 * 1024 * 1024 + 1))
        WriteErrorLog(New Exception("Leitung fehlt"))
        WriteErrorLog(New Exception("Zweiter Fehler"))
        ' The old log is renamed with today's date at its full size, so the first new message went
        ' into a fresh Error.txt and the second was appended to it.
        Assert.Equal(2 * 1024 * 1024 + 1, New FileInfo(sRolled).Length)
        Assert.Matches("Leitung fehlt(.|\n)*Zweiter Fehler", File.ReadAllText(sFile))
        File.Delete(sRolled)
        File.Delete(sFile)
    End Sub
End Class
