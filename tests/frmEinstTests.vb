Imports System.IO
Imports LanmeDex

Public Class frmEinstTests

    ''' <summary>
    ''' Waits until the settings form is open, whether a command or the button opened it, and checks
    ''' that the bar's timer stays stopped meanwhile.
    ''' </summary>
    Private Function Einstellungen(ByVal f As frmStart) As frmEinst
        Assert.True(WaitFor(Function() Application.OpenForms.OfType(Of frmEinst).Any()))
        Assert.False(f.Timer1.Enabled)
        Return Application.OpenForms.OfType(Of frmEinst).First()
    End Function

    <Fact>
    Sub SavedSettingsAreWrittenAndLineReopened()
        Dim sBase As String = NewBase()
        ' Console output is captured so the line's close and open messages can be checked.
        ' CloseBar gives standard output back.
        Dim oOut As New StringWriter
        Console.SetOut(oOut)
        Dim f As frmStart = StartBar(sBase)
        Try
            ' The row named cmd2Tapi.txt is the bar's command input. The test later expects the
            ' bar to have removed it.
            SendCommand(sBase, "openeinst")
            Dim e As frmEinst = Einstellungen(f)
            ' A TAPI_Amt value in another group is inserted while the form is open. It must
            ' survive the save unchanged, which shows that saving writes only the Optionen group.
            Assert.True(New Tab_INI With {.Grp = "Andere", .Var = "TAPI_Amt", .Wert = "5"}.Insert())
            Assert.Equal("PN Testleitung", e.cboLine.Text)
            Assert.Equal("200", e.txtPosX.Text)
            e.txtAmt.Text = "8"
            e.txtPosX.Text = "120"
            e.chkFuehrende0.Checked = True
            e.btnSpeichern.PerformClick()
            ' Saving reopens the line. The bar must be back to ready with its timer running again.
            Assert.True(WaitFor(Function() f.AnrufText.Text = "Bereit" And f.Timer1.Enabled))
            Assert.Equal("8", New Tab_INI("Optionen", "TAPI_Amt").Wert)
            Assert.Equal("5", New Tab_INI("Andere", "TAPI_Amt").Wert)
            Assert.Equal("120", New Tab_INI("Optionen", "TAPI_PosX").Wert)
            Assert.Equal("True", New Tab_INI("Optionen", "TAPI_Anruf_Fuehrende0Abschneiden").Wert)
            Assert.Equal("8", cEinst.TAPI_Amt)
            Assert.Equal(120, f.Left)
            Assert.Matches("close PN Testleitung\s+open PN Testleitung", oOut.ToString())
            Assert.Equal("", CommandRow(sBase, "cmd2Tapi.txt"))
        Finally
            CloseBar(f)
        End Try
    End Sub

    <Fact>
    Sub UnknownLineLeavesBarNotReady()
        Dim f As frmStart = StartBar(NewBase())
        Try
            f.btnEinst.PerformClick()
            Dim e As frmEinst = Einstellungen(f)
            ' No line matches this name, so the bar ends not ready, yet the name is still saved.
            e.cboLine.Text = "Gibt es nicht"
            e.btnSpeichern.PerformClick()
            Assert.True(WaitFor(Function() f.AnrufText.Text = "Nicht bereit" And f.Timer1.Enabled))
            Assert.Equal("Gibt es nicht", New Tab_INI("Optionen", "TAPI_LineName").Wert)
        Finally
            CloseBar(f)
        End Try
    End Sub
End Class
