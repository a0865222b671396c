Imports LanmeDex

Public Class TapiTests

    <Fact>
    Sub AnsweredCallIsLoggedInBothTables()
        Dim sBase As String = NewBase()
        Dim f As frmStart = StartBar(sBase)
        Try
            Dim a As New Tab_Tapi_Anrufe
            ' Appends the event line to the file that NewBase named in LANMEDEX_TAPI_EVENTS.
            Ring(sBase, "ring 41 01701234567")
            ' WaitFor pumps the bar's messages and re-runs the read until a row is found or 10
            ' seconds pass. When it succeeds, a holds that row's fields.
            Assert.True(WaitFor(Function() a.ReadByFilter("CallID = 41")))
            ' The time part is matched only by pattern, because it depends on when the test runs.
            Assert.Matches("^01701234567 Müller, Stuttgart \d\d:\d\d$", f.AnrufText.Text)
            Assert.Equal("MUELLER", a.AdressMatchcode)
            Ring(sBase, "connect 41")
            Assert.True(WaitFor(Function() a.ReadByFilter("CallID = 41 and KzAngenommen = True")))
            Ring(sBase, "hangup 41")
            ' The server-side row is reached through the ServerID of the local row.
            Dim s As New Tab_Tapi_anrufeserver(a.ServerID)
            Assert.True(s.KzAngenommen)
            Assert.False(s.KzNeu)
            Assert.Equal("HUBER 7", s.NameAngenommen)
            Assert.False(a.CallActive)
            ' Inserting a second row and reading it back by its new ID checks the round trip
            ' through the table.
            Dim s2 As New Tab_Tapi_anrufeserver With {.AnrufNr = "Zweiter"}
            Assert.True(s2.Insert())
            Assert.Equal("Zweiter", New Tab_Tapi_anrufeserver(s2.ID).AnrufNr)
        Finally
            CloseBar(f)
        End Try
    End Sub

    <Fact>
    Sub UnansweredCallStaysNotAnswered()
        Dim sBase As String = NewBase()
        Dim f As frmStart = StartBar(sBase)
        Try
            Dim a As New Tab_Tapi_Anrufe
            Ring(sBase, "ring 42 089445566")
            Assert.True(WaitFor(Function() a.ReadByFilter("CallID = 42")))
            ' Hangup comes with no connect before it, so the call must end unanswered.
            Ring(sBase, "hangup 42")
            Assert.True(WaitFor(Function() a.ReadByFilter("CallID = 42 and CallActive = False")))
            Assert.False(a.KzAngenommen)
            Dim s As New Tab_Tapi_anrufeserver(a.ServerID)
            Assert.False(s.KzNeu)
            Assert.False(s.KzAngenommen)
        Finally
            CloseBar(f)
        End Try
    End Sub
End Class
