<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEinst
    Inherits System.Windows.Forms.Form

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblLine = New System.Windows.Forms.Label()
        Me.cboLine = New System.Windows.Forms.ComboBox()
        Me.chkAnrufeAnzeigen = New System.Windows.Forms.CheckBox()
        Me.chkFuehrende0 = New System.Windows.Forms.CheckBox()
        Me.lblAmt = New System.Windows.Forms.Label()
        Me.txtAmt = New System.Windows.Forms.TextBox()
        Me.lblMediaMode = New System.Windows.Forms.Label()
        Me.txtMediaMode = New System.Windows.Forms.TextBox()
        Me.lblPos = New System.Windows.Forms.Label()
        Me.txtPosX = New System.Windows.Forms.TextBox()
        Me.txtPosY = New System.Windows.Forms.TextBox()
        Me.btnSpeichern = New System.Windows.Forms.Button()
        Me.btnAbbrechen = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblLine
        '
        Me.lblLine.AutoSize = True
        Me.lblLine.Location = New System.Drawing.Point(12, 15)
        Me.lblLine.Name = "lblLine"
        Me.lblLine.TabIndex = 0
        Me.lblLine.Text = "Leitung"
        '
        'cboLine
        '
        Me.cboLine.Location = New System.Drawing.Point(110, 12)
        Me.cboLine.Name = "cboLine"
        Me.cboLine.Size = New System.Drawing.Size(230, 21)
        Me.cboLine.TabIndex = 1
        '
        'chkAnrufeAnzeigen
        '
        Me.chkAnrufeAnzeigen.Location = New System.Drawing.Point(110, 42)
        Me.chkAnrufeAnzeigen.Name = "chkAnrufeAnzeigen"
        Me.chkAnrufeAnzeigen.Size = New System.Drawing.Size(230, 17)
        Me.chkAnrufeAnzeigen.TabIndex = 2
        Me.chkAnrufeAnzeigen.Text = "Anrufe anzeigen"
        Me.chkAnrufeAnzeigen.UseVisualStyleBackColor = True
        '
        'chkFuehrende0
        '
        Me.chkFuehrende0.Location = New System.Drawing.Point(110, 68)
        Me.chkFuehrende0.Name = "chkFuehrende0"
        Me.chkFuehrende0.Size = New System.Drawing.Size(230, 17)
        Me.chkFuehrende0.TabIndex = 3
        Me.chkFuehrende0.Text = "Führende 0 abschneiden"
        Me.chkFuehrende0.UseVisualStyleBackColor = True
        '
        'lblAmt
        '
        Me.lblAmt.AutoSize = True
        Me.lblAmt.Location = New System.Drawing.Point(12, 99)
        Me.lblAmt.Name = "lblAmt"
        Me.lblAmt.TabIndex = 4
        Me.lblAmt.Text = "Amt"
        '
        'txtAmt
        '
        Me.txtAmt.Location = New System.Drawing.Point(110, 96)
        Me.txtAmt.Name = "txtAmt"
        Me.txtAmt.Size = New System.Drawing.Size(60, 20)
        Me.txtAmt.TabIndex = 5
        '
        'lblMediaMode
        '
        Me.lblMediaMode.AutoSize = True
        Me.lblMediaMode.Location = New System.Drawing.Point(12, 125)
        Me.lblMediaMode.Name = "lblMediaMode"
        Me.lblMediaMode.TabIndex = 6
        Me.lblMediaMode.Text = "Media Mode"
        '
        'txtMediaMode
        '
        Me.txtMediaMode.Location = New System.Drawing.Point(110, 122)
        Me.txtMediaMode.Name = "txtMediaMode"
        Me.txtMediaMode.Size = New System.Drawing.Size(60, 20)
        Me.txtMediaMode.TabIndex = 7
        '
        'lblPos
        '
        Me.lblPos.AutoSize = True
        Me.lblPos.Location = New System.Drawing.Point(12, 151)
        Me.lblPos.Name = "lblPos"
        Me.lblPos.TabIndex = 8
        Me.lblPos.Text = "Position X / Y"
        '
        'txtPosX
        '
        Me.txtPosX.Location = New System.Drawing.Point(110, 148)
        Me.txtPosX.Name = "txtPosX"
        Me.txtPosX.Size = New System.Drawing.Size(60, 20)
        Me.txtPosX.TabIndex = 9
        '
        'txtPosY
        '
        Me.txtPosY.Location = New System.Drawing.Point(180, 148)
        Me.txtPosY.Name = "txtPosY"
        Me.txtPosY.Size = New System.Drawing.Size(60, 20)
        Me.txtPosY.TabIndex = 10
        '
        'btnSpeichern
        '
        Me.btnSpeichern.Location = New System.Drawing.Point(184, 184)
        Me.btnSpeichern.Name = "btnSpeichern"
        Me.btnSpeichern.Size = New System.Drawing.Size(75, 23)
        Me.btnSpeichern.TabIndex = 11
        Me.btnSpeichern.Text = "Speichern"
        Me.btnSpeichern.UseVisualStyleBackColor = True
        '
        'btnAbbrechen
        '
        Me.btnAbbrechen.Location = New System.Drawing.Point(265, 184)
        Me.btnAbbrechen.Name = "btnAbbrechen"
        Me.btnAbbrechen.Size = New System.Drawing.Size(75, 23)
        Me.btnAbbrechen.TabIndex = 12
        Me.btnAbbrechen.Text = "Abbrechen"
        Me.btnAbbrechen.UseVisualStyleBackColor = True
        '
        'frmEinst
        '
        Me.AcceptButton = Me.btnSpeichern
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnAbbrechen
        Me.ClientSize = New System.Drawing.Size(352, 219)
        Me.Controls.Add(Me.lblLine)
        Me.Controls.Add(Me.cboLine)
        Me.Controls.Add(Me.chkAnrufeAnzeigen)
        Me.Controls.Add(Me.chkFuehrende0)
        Me.Controls.Add(Me.lblAmt)
        Me.Controls.Add(Me.txtAmt)
        Me.Controls.Add(Me.lblMediaMode)
        Me.Controls.Add(Me.txtMediaMode)
        Me.Controls.Add(Me.lblPos)
        Me.Controls.Add(Me.txtPosX)
        Me.Controls.Add(Me.txtPosY)
        Me.Controls.Add(Me.btnSpeichern)
        Me.Controls.Add(Me.btnAbbrechen)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmEinst"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "PN TAPI Einstellungen"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend lblLine As Label
    Friend cboLine As ComboBox
    Friend chkAnrufeAnzeigen As CheckBox
    Friend chkFuehrende0 As CheckBox
    Friend lblAmt As Label
    Friend txtAmt As TextBox
    Friend lblMediaMode As Label
    Friend txtMediaMode As TextBox
    Friend lblPos As Label
    Friend txtPosX As TextBox
    Friend txtPosY As TextBox
    Friend WithEvents btnSpeichern As Button
    Friend WithEvents btnAbbrechen As Button
End Class
