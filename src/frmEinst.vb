Option Compare Text

''' <summary>
''' The settings window, which frmStart.OpenEinst shows while the line is closed and the poll
''' stopped. Saving writes each option through its setOpt_ function (INI and cEinst). Closing, saved
''' or not, runs the call bar's Init, which reopens the line and restarts the poll.
''' </summary>
Public Class frmEinst
    Private ReadOnly frm As frmStart

    Public Sub New(ByVal _frm As frmStart)
        InitializeComponent()
        frm = _frm
    End Sub

    ''' <summary>
    ''' The position shown is where the call bar stands now.
    ''' </summary>
    Private Sub frmEinst_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            cboLine.Items.AddRange(cTapi.LineNames())
            cboLine.Text = cEinst.TAPI_Line
            chkAnrufeAnzeigen.Checked = cEinst.TAPI_AnrufeAnzeigen
            chkFuehrende0.Checked = cEinst.TAPI_Anruf_Fuehrende0Abschneiden
            txtAmt.Text = cEinst.TAPI_Amt
            txtMediaMode.Text = CStr(cEinst.TAPI_MediaMode)
            txtPosX.Text = CStr(frm.Location.X)
            txtPosY.Text = CStr(frm.Location.Y)
        Catch ex As Exception
            msgError(ex)
        End Try
    End Sub

    Private Sub btnSpeichern_Click(sender As Object, e As EventArgs) Handles btnSpeichern.Click
        Try
            setOpt_Line(cboLine.Text)
            setOpt_TAPI_AnrufeAnzeigen(chkAnrufeAnzeigen.Checked)
            setOpt_TAPI_Anruf_Fuehrende0Abschneiden(chkFuehrende0.Checked)
            setOpt_TAPI_Amt(txtAmt.Text)
            setOpt_TAPI_MediaMode(c_int(txtMediaMode.Text))
            setOpt_TAPI_PosX(txtPosX.Text)
            setOpt_TAPI_PosY(txtPosY.Text)
            frm.Location = New Point(cEinst.TAPI_PosX, cEinst.TAPI_PosY)
            Close()
        Catch ex As Exception
            msgError(ex)
        End Try
    End Sub

    Private Sub btnAbbrechen_Click(sender As Object, e As EventArgs) Handles btnAbbrechen.Click
        Close()
    End Sub

    Private Sub frmEinst_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        frm.Init()
    End Sub
End Class
