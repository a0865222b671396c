<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmStart
    Inherits System.Windows.Forms.Form

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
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

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmStart))
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.btnEinst = New System.Windows.Forms.Button()
        Me.btnOpenAdresse = New System.Windows.Forms.Button()
        Me.btnTelefonListe = New System.Windows.Forms.Button()
        Me.AnrufText = New System.Windows.Forms.Label()
        Me.btnTest = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Timer1
        '
        Me.Timer1.Interval = 500
        '
        'btnEinst
        '
        Me.btnEinst.BackgroundImage = My.Resources.Resources.gear
        Me.btnEinst.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.btnEinst.Location = New System.Drawing.Point(462, 3)
        Me.btnEinst.Name = "btnEinst"
        Me.btnEinst.Size = New System.Drawing.Size(30, 28)
        Me.btnEinst.TabIndex = 5
        Me.btnEinst.UseVisualStyleBackColor = True
        '
        'btnOpenAdresse
        '
        Me.btnOpenAdresse.BackgroundImage = My.Resources.Resources.user_into
        Me.btnOpenAdresse.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.btnOpenAdresse.Location = New System.Drawing.Point(394, 3)
        Me.btnOpenAdresse.Name = "btnOpenAdresse"
        Me.btnOpenAdresse.Size = New System.Drawing.Size(30, 28)
        Me.btnOpenAdresse.TabIndex = 2
        Me.btnOpenAdresse.UseVisualStyleBackColor = True
        '
        'btnTelefonListe
        '
        Me.btnTelefonListe.BackgroundImage = My.Resources.Resources.telephone_scroll
        Me.btnTelefonListe.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.btnTelefonListe.Location = New System.Drawing.Point(428, 3)
        Me.btnTelefonListe.Name = "btnTelefonListe"
        Me.btnTelefonListe.Size = New System.Drawing.Size(30, 28)
        Me.btnTelefonListe.TabIndex = 0
        Me.btnTelefonListe.UseVisualStyleBackColor = True
        '
        'AnrufText
        '
        Me.AnrufText.AutoSize = True
        Me.AnrufText.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AnrufText.Location = New System.Drawing.Point(12, 9)
        Me.AnrufText.Name = "AnrufText"
        Me.AnrufText.Size = New System.Drawing.Size(252, 17)
        Me.AnrufText.TabIndex = 6
        Me.AnrufText.Text = "                                                             "
        '
        'btnTest
        '
        Me.btnTest.Location = New System.Drawing.Point(348, 3)
        Me.btnTest.Name = "btnTest"
        Me.btnTest.Size = New System.Drawing.Size(40, 23)
        Me.btnTest.TabIndex = 7
        Me.btnTest.Text = "Test"
        Me.btnTest.UseVisualStyleBackColor = False
        Me.btnTest.Visible = False
        '
        'frmStart
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(502, 33)
        Me.Controls.Add(Me.btnEinst)
        Me.Controls.Add(Me.btnTelefonListe)
        Me.Controls.Add(Me.btnOpenAdresse)
        Me.Controls.Add(Me.btnTest)
        Me.Controls.Add(Me.AnrufText)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmStart"
        Me.Text = "PN TAPI"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents btnTelefonListe As Button
    Friend WithEvents btnOpenAdresse As Button
    Friend WithEvents btnEinst As Button
    ''' <summary>
    ''' Timer1 ticks every 500 ms and is enabled only by Init, so polling starts after the line-open
    ''' attempt.
    ''' </summary>
    Friend WithEvents Timer1 As Timer
    Friend WithEvents AnrufText As Label
    ''' <summary>
    ''' btnTest starts with Visible = False in InitializeComponent.
    ''' </summary>
    Friend WithEvents btnTest As Button
End Class
