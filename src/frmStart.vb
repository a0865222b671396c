' Runs a small telephony window that opens a configured TAPI line, polls a shared command table
' for instructions, and records incoming calls. On load it reads settings, opens database handles,
' restores the saved window position, creates the TAPI object and calls Init, which starts the
' polling timer. Each timer tick reads this tool's command row, splits it on "|", runs the command
' and usually deletes the row. Requests to the host program go into the same table under a second
' command name. Call callbacks normalize the number, look up an address, and write a per-day
' server row and a per-call row that later callbacks mark answered or ended. Option Compare Text
' makes the "=", Like and Select Case string comparisons below case-insensitive.
Option Compare Text

Imports MySql.Data.MySqlClient
Imports System.Data.Odbc
Imports Traysoft.AddTapi
Imports System.Runtime.InteropServices

Partial Public Class frmStart

    '****************************************************************************************************
    'Geerbte Sachen
    Public Property mAdressart As String = ""
    ''' <summary>
    ''' Together with mAdressart and mObjekt, holds the address of the last identified caller;
    ''' OnAnruf sets or clears all three, and btnOpenAdresse_Click sends them to the host only when
    ''' the address type is not empty.
    ''' </summary>
    Public Property mAdressNr As Integer = 0
    Public Property mObjekt As String = ""

    ''' <summary>
    ''' The order matters: cEinst must exist before its instance number, database values and window
    ''' position are used, and cTapi must exist before Init opens the line.
    ''' </summary>
    Private Sub Start_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            setTooltips()
            cEinst = New Einst

            ' The instance number appears in the title only when it is positive, so several
            ' running windows can be told apart.
            If cEinst.InstanzNr > 0 Then
                Me.Text = "PN TAPI (" & cEinst.InstanzNr & ")"
            End If

            dbHWINI = New DB("HWINI")
            dbAdressen = New DB("Adressen")
            dbDaten = New DB("Daten")

            ' Database-stored settings are read only when the first part of the settings loaded
            ' correctly.
            If cEinst.Teil1_OK = True Then
                cEinst.Read_DBWerte()
            End If

            ' **************************************
            ' Start Speicherort
            Dim pt As New Point
            pt.X = cEinst.TAPI_PosX
            pt.Y = cEinst.TAPI_PosY
            Me.Location = pt

            cTapi = New Tapi(Me)
            Init()

            If Me.WindowState <> FormWindowState.Normal Then
                Me.WindowState = FormWindowState.Normal
            End If


            TopMost = True

            If cEinst.DebugModus Then
                btnTest.Visible = True
            End If
        Catch ex As Exception
            msgError(ex)
        End Try


    End Sub
    ''' <summary>
    ''' Status text shows whether the configured line opened, but the timer is enabled either way,
    ''' so commands are still polled when the line is not ready; OpenEinst does the reverse by
    ''' stopping the timer and closing the line.
    ''' </summary>
    Public Sub Init()
        Try
            If cTapi.OpenLineByName(cEinst.TAPI_Line) Then
                AnrufText.Text = "Bereit"
            Else
                AnrufText.Text = "Nicht bereit"
            End If
            Timer1.Enabled = True
        Catch ex As Exception
            msgError(ex)
        End Try
    End Sub

#Region "Commands"
    Private Sub setTooltips()
        Try
            Dim ttOptions = New ToolTip With {
                .AutoPopDelay = 5000,
                .InitialDelay = 1000,
                .ReshowDelay = 500,
                .ShowAlways = True
            }

            ' Set up the ToolTip text for the Object
            ttOptions.SetToolTip(Me.btnEinst, "Einstellungen")
            ttOptions.SetToolTip(Me.btnOpenAdresse, "Adresse öffnen")
            ttOptions.SetToolTip(Me.btnTelefonListe, "Telefonliste öffnen")
        Catch ex As Exception
            msgError(ex)
        End Try
    End Sub

    Private Sub btnEinst_Click(sender As Object, e As EventArgs) Handles btnEinst.Click
        Try
            OpenEinst()
        Catch ex As Exception
            msgError(ex)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Exceptions are swallowed here so a failing poll does not raise a message box on every tick.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        Try
            onCmd2Tapi()

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' The command row holds "name|parameter", for example "dial|0301234" calls Dial("0301234"); an
    ''' empty or unknown name matches no case and the row is left as is. The first three cases
    ''' delete the row after acting, while OptionenInit and Testanruf delete it first.
    ''' </summary>
    Private Sub onCmd2Tapi()
        Try
            ' Immer an DB "tCmdTools" , ToolName = "TAPI" anhängen, immer löschen wenn ausgelesen

            Dim sCmd2Tapi = cmd_FromHW()
            Dim aPar As String() = Split(CStr(sCmd2Tapi), "|")

            Select Case aPar(0)
                Case "openeinst"
                    OpenEinst()
                    cmd_Del(cEinst.sCmdName2Tapi)
                Case "dial"
                    Dial(aPar(1))
                    cmd_Del(cEinst.sCmdName2Tapi)
                Case "hangup"
                    HangUp()
                    cmd_Del(cEinst.sCmdName2Tapi)
                Case "close"
                    ' In debug mode "close" is ignored and the row is not deleted, so it is seen
                    ' again on every tick.
                    If cEinst.DebugModus = True Then
                    Else
                        cmd_Del(cEinst.sCmdName2Tapi)
                        Application.Exit()
                    End If
                Case "OptionenInit"
                    cmd_Del(cEinst.sCmdName2Tapi)
                    cEinst.Read_All_3_Optionen()
                Case "Testanruf"
                    cmd_Del(cEinst.sCmdName2Tapi)
                    ' Ticks are 100 ns units, so dividing the difference since midnight by 1000
                    ' counts 100 µs steps; one second after midnight gives 10,000,000 / 1000 =
                    ' 10,000, and a whole day stays below about 864,000,000.
                    Dim iCallID = c_int(DateTime.Now.Ticks / 1000 - Date.Today.Ticks / 1000)
                    OnAnruf(iCallID, "", "", aPar(1))
            End Select


        Catch ex As Exception
        End Try
    End Sub

    Private Sub btnOpenAdresse_Click(sender As Object, e As EventArgs) Handles btnOpenAdresse.Click
        Try
            If c_len(mAdressart) > 0 Then
                cmd2hw("OpenAdr", mAdressart, c_str(mAdressNr), mObjekt)
            End If
        Catch ex As Exception
            msgError(ex)
        End Try
    End Sub

    Private Sub btnTelefonListe_Click(sender As Object, e As EventArgs) Handles btnTelefonListe.Click
        Try
            cmd2hw("OpenList", "", "", "")
        Catch ex As Exception
            msgError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Builds "action|p1|p2|p3", for example "OpenList|||", and upserts the single row keyed by
    ''' tool TAPI and sCmdName2HW, so a newer command overwrites one the host has not read yet;
    ''' Erledigt is reset to False each time. Single quotes are doubled so the name fits inside the
    ''' SQL literal.
    ''' </summary>
    Public Sub cmd2hw(ByVal sAction As String, ByVal sPar1 As String, ByVal sPar2 As String, ByVal sPar3 As String)
        Try
            Dim sCmd2Hw As String = sAction & "|" & sPar1 & "|" & sPar2 & "|" & sPar3

            Dim cCmd As New Tab_cmdTools(cEinst.PathTemp)
            cCmd.ReadByFilter("Toolname = 'TAPI' and CmdName = '" & Replace(cEinst.sCmdName2HW, "'", "''") & "'", "")
            cCmd.Toolname = "TAPI"
            cCmd.cmdName = cEinst.sCmdName2HW
            cCmd.CmdPar = sCmd2Hw
            cCmd.Erledigt = False
            If cCmd.NoMatch Then
                cCmd.Insert()
            Else
                cCmd.Update()
            End If
        Catch ex As Exception
            msgError(ex)
        End Try

    End Sub
    ''' <summary>
    ''' Returns the stored parameter string, or "" when no row matches or reading fails; the Object
    ''' return is always a String here, and the caller converts it with CStr.
    ''' </summary>
    Public Function cmd_FromHW() As Object
        ' Immer an DB "tCmdTools" , ToolName = "TAPI" anhängen!
        Dim sCmd2Tapi As String = ""

        Try

            Dim cCmd As New Tab_cmdTools(cEinst.PathTemp)
            cCmd.ReadByFilter("Toolname = 'TAPI' and CmdName = '" & Replace(cEinst.sCmdName2Tapi, "'", "''") & "'", "")
            If Not cCmd.NoMatch Then
                sCmd2Tapi = cCmd.CmdPar
            End If
        Catch ex As Exception
            msgError(ex)
        End Try

        Return sCmd2Tapi

    End Function
    ''' <summary>
    ''' Returns True only when Delete did not throw; errors are shown and give False.
    ''' </summary>
    Public Function cmd_Del(ByVal sCmdname As String) As Object
        ' Immer an DB "tCmdTools" , ToolName = "TAPI" anhängen!
        ' Tool und Cmdname
        Dim result As Boolean = False

        Try
            Dim cCmd As New Tab_cmdTools(cEinst.PathTemp)
            cCmd.Delete("Toolname = 'TAPI' and CmdName = '" & Replace(sCmdname, "'", "''") & "'")
            result = True

        Catch ex As Exception
            msgError(ex)
        End Try

        Return result

    End Function

    ''' <summary>
    ''' The raw number is shown at once. Normalization, lookup and storage happen only when
    ''' TAPI_AnrufeAnzeigen is set, otherwise only the display text changes.
    ''' </summary>
    Public Sub OnAnruf(lCallID As Long, sCallerIDName As String, sCallerdID As String, sTelNr As String)
        ' Callback from Server
        Try
            AnrufText.Text = sTelNr
            If Me.WindowState <> FormWindowState.Normal Then
                Me.WindowState = FormWindowState.Normal
            End If
            TopMost = True

            If cEinst.TAPI_AnrufeAnzeigen Then
                If cEinst.TAPI_Anruf_Fuehrende0Abschneiden = True Then
                    ' A leading zero is cut only when more than one character is present, so
                    ' "0301234" becomes "301234" while a lone "0" stays.
                    If c_left(sTelNr, 1) = "0" And Len(sTelNr) > 1 Then
                        sTelNr = Mid(sTelNr, 2)
                    End If
                End If
                If cEinst.TAPI_Anruf_0049_enfernen = True Then
                    ' "00493012345" becomes "0" & "3012345" = "03012345", and "+493012345" becomes
                    ' "03012345". This runs after the zero cut, so with both options set "0049…"
                    ' is already "049…" and no longer matches this pattern.
                    If sTelNr Like "0049*" Then
                        sTelNr = "0" & Mid(sTelNr, 5)
                    End If
                    If sTelNr Like "+49*" Then
                        sTelNr = "0" & Mid(sTelNr, 4)
                    End If
                End If

                ' bUngenau is handed to FindAdresse and afterwards drives the "?" marker in the
                ' display and the KzUngenau field of the call row.
                Dim bUngenau As Boolean = False

                Dim cTapiIdx As New Tab_Tapi_telidx_Ext
                cTapiIdx.FindAdresse(sTelNr, bUngenau)

                If Not cTapiIdx.NoMatch Then
                    mAdressart = cTapiIdx.Adressart
                    mAdressNr = cTapiIdx.AdressNr
                    mObjekt = cTapiIdx.Objekt

                    If bUngenau Then
                        AnrufText.Text = sTelNr & " ? " & cTapiIdx.AdressKurztext & " " & Format$(Now, "HH:mm")
                    Else
                        AnrufText.Text = sTelNr & " " & cTapiIdx.AdressKurztext & " " & Format$(Now, "HH:mm")
                    End If

                Else
                    ' Clearing the three properties when nothing matches makes the open-address
                    ' button do nothing.
                    mAdressart = ""
                    mAdressNr = 0
                    mObjekt = ""
                    AnrufText.Text = sTelNr & " unbekannt " & Format$(Now, "HH:mm")
                End If

                ' Tabelle_Tapi_anrufeserver
                Dim IDAnruf As Long = 0
                ' The key is the date in yyyy-MM-dd form, an underscore and the number, so
                ' repeated calls from one number on one day share a server row while it is still
                ' flagged new.
                Dim sAnrufNr As String = Format$(Now, "yyyy-MM-dd") & "_" & sTelNr
                Dim tapi_anrufeserver As New Tab_Tapi_anrufeserver
                ' ID DESC makes the newest matching row the one that is read.
                tapi_anrufeserver.ReadByFilter("AnrufNr = '" & Replace(sAnrufNr, "'", "''") & "' and KzNEU = True", "ID DESC")
                If tapi_anrufeserver.NoMatch Then
                    tapi_anrufeserver.AnrufNr = sAnrufNr
                    tapi_anrufeserver.KzNeu = True
                    If tapi_anrufeserver.Insert Then
                        IDAnruf = tapi_anrufeserver.ID
                    End If
                    ' When the insert does not yield an ID, the same filter is read again to pick
                    ' up the newest matching row; IDAnruf stays 0 if none is found.
                    If IDAnruf = 0 Then
                        tapi_anrufeserver.ReadByFilter("AnrufNr = '" & Replace(sAnrufNr, "'", "''") & "' and KzNEU = True", "ID DESC")
                        If Not tapi_anrufeserver.NoMatch Then
                            IDAnruf = tapi_anrufeserver.ID
                        End If
                    End If
                Else
                    IDAnruf = tapi_anrufeserver.ID
                End If

                'tapi_anrufe (load/save)
                Dim cAnruf As New Tab_Tapi_Anrufe
                ' The active row for this CallID is reused if present; the number, time and
                ' address fields are overwritten either way, and only new rows get the call ID,
                ' active flag, day key and server link.
                cAnruf.ReadByFilter("CallID = " & lCallID & " and CallActive = true")
                cAnruf.AnrufTel = sTelNr
                cAnruf.AnrufDatumZeit = Now
                cAnruf.KzAngenommen = False
                cAnruf.KzUngenau = bUngenau
                If Not cTapiIdx.NoMatch Then
                    cAnruf.Tel = cTapiIdx.Tel
                    cAnruf.Adressart = cTapiIdx.Adressart
                    cAnruf.AdressNr = cTapiIdx.AdressNr
                    cAnruf.AdressMatchcode = cTapiIdx.AdressMatchcode
                    cAnruf.AdressKurztext = cTapiIdx.AdressKurztext
                    cAnruf.AdressMemo = cTapiIdx.AdressMemo
                    cAnruf.Objekt = cTapiIdx.Objekt
                    cAnruf.ObjektMemo = cTapiIdx.ObjektMemo
                    cAnruf.Sachbearbeiter = cTapiIdx.Sachbearbeiter
                End If

                If cAnruf.NoMatch Then
                    cAnruf.CallHandle = 0
                    cAnruf.CallID = CInt(lCallID)
                    cAnruf.CallActive = True
                    cAnruf.AnrufNr = sAnrufNr
                    cAnruf.ServerID = CInt(IDAnruf)

                    cAnruf.Insert()
                Else
                    cAnruf.Update()
                End If
            End If
        Catch ex As Exception
            msgError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Marks the active call row answered and inactive, then marks its server row answered and no
    ''' longer new, recording the employee matchcode and number. Because CallActive becomes False, a
    ''' later disconnect for the same call finds no active row.
    ''' </summary>
    Public Sub OnCallConnected(lCallID As Long)

        Try
            Dim cAnruf As New Tab_Tapi_Anrufe
            cAnruf.ReadByFilter("CallID = " & lCallID & " and CallActive = True")
            If Not cAnruf.NoMatch Then
                cAnruf.KzAngenommen = True
                If cAnruf.CallActive Then
                    cAnruf.CallActive = False
                End If
                cAnruf.Update()

                ' The server row is loaded through the ServerID stored on the call row.
                Dim cAnrufserver As New Tab_Tapi_anrufeserver(cAnruf.ServerID)
                If Not cAnrufserver.NoMatch Then
                    cAnrufserver.KzAngenommen = True
                    cAnrufserver.KzNeu = False
                    cAnrufserver.NameAngenommen = cEinst.MitarbeiterMatchcode & " " & cEinst.MitarbeiterNr
                    cAnrufserver.Update()
                End If
            End If

        Catch ex As Exception
            msgError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Ends a call that is still active, which is an unanswered one: the call row becomes inactive
    ''' and the server row loses its new flag without being marked answered.
    ''' </summary>
    Public Sub OnCallDisconnected(lCallID As Long)

        Try
            Dim cAnruf As New Tab_Tapi_Anrufe
            cAnruf.ReadByFilter("CallID = " & lCallID & " and CallActive = True")
            If Not cAnruf.NoMatch Then
                If cAnruf.CallActive Then
                    cAnruf.CallActive = False
                    cAnruf.Update()
                End If

                Dim cAnrufserver As New Tab_Tapi_anrufeserver(cAnruf.ServerID)
                If Not cAnrufserver.NoMatch Then
                    cAnrufserver.KzNeu = False
                    cAnrufserver.Update()
                End If

            End If
            ' Only a dialing status is replaced, so caller details shown for an incoming call
            ' remain visible.
            If AnrufText.Text Like "Wähle*" Then
                AnrufText.Text = "Aufgelegt"
            End If
        Catch ex As Exception
            msgError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Polling stops and the line is closed before the settings form opens. Show is non-modal, so
    ''' this returns at once and the line stays closed until Init runs again.
    ''' </summary>
    Private Sub OpenEinst()
        Try
            Timer1.Enabled = False

            cTapi.CloseLineByName(cEinst.TAPI_Line)

            Dim frm = New frmEinst(Me)

            frm.Show()
            frm.TopMost = True

        Catch ex As Exception
            msgError(ex)
        End Try
    End Sub
    Private Sub Dial(ByVal sTel As String)
        Try
            cTapi.Dial(sTel)
            AnrufText.Text = "Wähle " & sTel

        Catch ex As Exception
            msgError(ex)
        End Try
    End Sub
    Private Sub HangUp()
        Try
            cTapi.HangUp()
            AnrufText.Text = "Lege auf ... "
        Catch ex As Exception
            msgError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The debug button runs a lookup for a fixed number and copies the three returned values into
    ''' the properties used by the open-address button.
    ''' </summary>
    Private Sub btnTest_Click(sender As Object, e As EventArgs) Handles btnTest.Click
        Try
            Dim sAdressart As String = ""
            Dim iAdressNr As Integer = 0
            Dim sObjekt As String = ""
            AnrufText.Text = Test_FindAdresse("01701234567", sAdressart, iAdressNr, sObjekt)
            mAdressart = sAdressart
            mAdressNr = iAdressNr
            mObjekt = sObjekt
        Catch ex As Exception
            msgError(ex)
        End Try
    End Sub
End Class
