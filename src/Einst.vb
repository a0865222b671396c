' Einst collects the program's startup settings and its stored options. The constructor reads the
' command-line argument, derives the command file names from the instance number and opens
' hw2000.ini through cIniFile, recording overall success in Teil1_OK. Read_DBWerte must be called
' after construction and does nothing unless Teil1_OK is True. It then loads the TAPI and employee
' options from the "Optionen" group and writes the program version back. Failures in the Read_All
' steps go to msgError and become a False result. The single-option getters swallow errors and
' fall back to "", 0 or False.
Option Compare Text
Imports System.Text.Encoding
Imports MySql.Data.MySqlClient

Public Class Einst
    '------------------------------------------------
    Public Property DebugModus As Boolean = False
    ''' <summary>
    ''' Computed once when the object is created and passed to setOpt_TAPI_Version during
    ''' Read_All_3_Optionen.
    ''' </summary>
    Public ReadOnly Property Version = c_left(Application.ProductVersion, 3)
    'Start-Optionen
    Public logAktion As String
    Public logTabelle As String = ""
    Public logKey As String = ""
    Public logMitarbNr As Integer = 0
    Public PathHandwerk As String = String.Empty
    Public PathTemp As String = String.Empty
    Public InstanzNr As Integer = 0

    'Optionen
    Public TAPI_AnrufeAnzeigen As Boolean = False
    Public TAPI_Anruf_Fuehrende0Abschneiden As Boolean = False
    Public TAPI_Anruf_0049_enfernen As Boolean = False
    Public Tapi_Genau As Boolean = False

    Public TAPI_Amt As String = ""
    Public TAPI_Line As String = ""
    Public TAPI_PosX As Integer = 0
    Public TAPI_PosY As Integer = 0
    Public TAPI_MediaMode As Integer = 0

    Public MitarbeiterNr As Integer = 0
    Public MitarbeiterMatchcode As String = ""
    Public DelOldTempFiles As Boolean = False
    Public DelOldTempFiles_Days As Integer = 0
    Public DaysToDeleteErrorFiles As Integer = 7
    Public sCmdName2Tapi As String = ""
    Public sCmdName2HW As String = ""
    '-------------------------------

    Public Property Teil1_OK As Boolean = False

    Public Sub New()
        Read_All()
    End Sub
    Function Read_All() As Boolean
        Dim bOK As Boolean = False
        Try
            Dim b As Boolean = False

            b = Read_All_1_CommandLine()

            If b Then
                ' A positive instance number gives each instance its own command files, e.g.
                ' InstanzNr 2 gives "cmd2hw_2.txt" and "cmd2Tapi_2.txt". A value of 0 or less
                ' keeps the unsuffixed names.
                If InstanzNr > 0 Then
                    sCmdName2HW = "cmd2hw_" & InstanzNr & ".txt"
                    sCmdName2Tapi = "cmd2Tapi_" & InstanzNr & ".txt"
                Else
                    sCmdName2HW = "cmd2hw.txt"
                    sCmdName2Tapi = "cmd2Tapi.txt"
                End If

                ' The INI file is only opened when the command line supplied both paths, because
                ' its location is built from PathHandwerk.
                b = Read_All_2_hw2000_INI()
            End If
            Teil1_OK = b
            bOK = b

        Catch ex As Exception
            msgError(ex)
        End Try
        Return bOK
    End Function
    Function Read_DBWerte() As Boolean
        Dim bOK As Boolean = False
        Try

            ' Without a successful constructor run, this returns False and leaves every option at
            ' its declared default.
            If Teil1_OK Then
                ' The result of Read_All_3_Optionen is ignored, so bOK reflects only the
                ' default-value step.
                Read_All_3_Optionen()
                bOK = Read_All_4_Stdrdwerte()
            End If

        Catch ex As Exception
            msgError(ex)
        End Try
        Return bOK
    End Function

    Private Function Read_All_2_hw2000_INI() As Boolean
        Dim bOK As Boolean = False
        Try
            Dim p As String
            ' The file name is appended directly, so PathHandwerk must end with a backslash. The
            ' value built from argument part 1 does; a value given in part 2 is used as typed.
            p = PathHandwerk & "hw2000.ini"

            cIniFile = New IniFile(p)
            bOK = cIniFile.ReadOK

        Catch ex As Exception
            msgError(ex)
        End Try
        Return bOK

    End Function
    Function Read_All_3_Optionen() As Boolean
        Dim bOK As Boolean = False
        Try
            TAPI_AnrufeAnzeigen = GetOpt_TAPI_AnrufeAnzeigen()
            TAPI_Anruf_Fuehrende0Abschneiden = GetOpt_TAPI_Anruf_Fuehrende0Abschneiden()

            ' These two flags call GetTabINI directly instead of through a GetOpt_ wrapper, so an
            ' exception from c_bool reaches this method's Catch and skips the remaining options.
            TAPI_Anruf_0049_enfernen = c_bool(GetTabINI("Optionen", "TAPI_Anruf_0049_enfernen"))

            Tapi_Genau = c_bool(GetTabINI("Optionen", "Tapi_Genau"))


            TAPI_Amt = GetOpt_TAPI_Amt()
            TAPI_Line = GetOpt_TAPI_Line()
            TAPI_PosX = GetOpt_TAPI_PosX()
            TAPI_PosY = GetOpt_TAPI_PosY()
            TAPI_MediaMode = GetOpt_TAPI_MediaMode()
            MitarbeiterNr = GetOpt_MitarbeiterNr()
            Dim M As New Tab_Mitarb(MitarbeiterNr)
            ' When no employee row matches MitarbeiterNr, MitarbeiterMatchcode keeps its previous
            ' value, initially "".
            If Not M.NoMatch Then MitarbeiterMatchcode = M.Matchcode

            setOpt_TAPI_Version(Version)

            bOK = True

        Catch ex As Exception
            msgError(ex)
        End Try
        Return bOK

    End Function
    Private Function Read_All_4_Stdrdwerte() As Boolean
        Dim bOK As Boolean = False
        Try
            ' A value of 0 is treated as unset and replaced by 14 days.
            If DelOldTempFiles_Days = 0 Then DelOldTempFiles_Days = 14
            bOK = True

        Catch ex As Exception
            msgError(ex)
        End Try
        Return bOK

    End Function
    Private Function Read_All_5_DBWerte() As Boolean
        Dim bOK As Boolean = False
        Try
            bOK = True

        Catch ex As Exception
            msgError(ex)
        End Try
        Return bOK

    End Function
    Private Function Read_All_1_CommandLine() As Boolean
        Dim bOK As Boolean = False

        Try
            ' Each argument is split on "|" and its parts are assigned by position. Example:
            ' "C:\App\"|D:\HW\|2|Debug gives PathTemp "C:\App\Temp\", PathHandwerk "D:\HW\",
            ' InstanzNr 2 and DebugModus True. If there are several arguments, later ones
            ' overwrite earlier values.
            For Each sArg As String In My.Application.CommandLineArgs
                Dim a As String() = Split(sArg, "|")
                Dim i As Integer = 0
                For Each s As String In a
                    i += 1
                    ' Quotation marks are stripped so that quoted paths containing spaces can be
                    ' concatenated.
                    s = Replace(s, Chr(34), "")

                    Select Case i
                        Case 1
                            PathHandwerk = s & "Handwerk\"
                            PathTemp = s & "Temp\"
                        Case 2 'optional
                            ' Len(s) converts to True for any non-empty part, so an empty second
                            ' part keeps the "Handwerk\" default.
                            If Len(s) Then PathHandwerk = s
                        Case 3
                            If Len(s) Then InstanzNr = c_int(s)
                        Case 4
                            ' Under Option Compare Text this match ignores case, so "debug" also
                            ' turns on debug mode.
                            If s = "Debug" Then DebugModus = True

                    End Select
                Next
            Next

            ' Without any argument both paths stay empty, and Exit Try returns False, which blocks
            ' the INI step.
            If PathHandwerk = "" Or PathTemp = "" Then
                Exit Try
            Else
                bOK = True
            End If
        Catch ex As Exception
            msgError(ex)
        End Try
        Return bOK
    End Function
    ''' <summary>
    ''' Returns "" when the row is missing or the lookup throws, so callers cannot tell an absent
    ''' option from an empty one.
    ''' </summary>
    Private Function GetTabINI(sGrp As String, sVar As String) As String
        Dim s As String = ""
        Try
            Dim t As New Tab_INI(sGrp, sVar)
            If t.NoMatch = False Then
                s = t.Wert
            End If

        Catch ex As Exception
        End Try
        Return s
    End Function
    Private Function GetOpt_TAPI_Line() As String
        Dim s As String = ""
        Try
            s = GetTabINI("Optionen", "TAPI_LineName")

        Catch ex As Exception
        End Try
        Return s
    End Function
    Private Function GetOpt_TAPI_MediaMode() As Integer
        Dim i As Integer = 0
        Try
            i = c_int(GetTabINI("Optionen", "TAPI_MediaMode"))

        Catch ex As Exception
        End Try
        Return i
    End Function
    Private Function GetOpt_TAPI_PosX() As Integer
        Dim i As Integer = 0
        Try
            i = c_int(GetTabINI("Optionen", "TAPI_PosX"))
        Catch ex As Exception
        End Try
        Return i
    End Function
    Private Function GetOpt_TAPI_PosY() As Integer
        Dim i As Integer = 0
        Try
            i = c_int(GetTabINI("Optionen", "TAPI_PosY"))
        Catch ex As Exception
        End Try
        Return i
    End Function
    Private Function GetOpt_TAPI_AnrufeAnzeigen() As Boolean
        Dim bOK As Boolean = False
        Try
            bOK = c_bool(GetTabINI("Optionen", "TAPI_AnrufeAnzeigen"))
        Catch ex As Exception
        End Try
        Return bOK
    End Function
    Private Function GetOpt_TAPI_Anruf_Fuehrende0Abschneiden() As Boolean
        Dim bOK As Boolean = False
        Try
            bOK = c_bool(GetTabINI("Optionen", "TAPI_Anruf_Fuehrende0Abschneiden"))
        Catch ex As Exception
        End Try
        Return bOK
    End Function
    Private Function GetOpt_TAPI_Amt() As String
        Dim s As String = ""
        Try
            s = GetTabINI("Optionen", "TAPI_Amt")
        Catch ex As Exception
        End Try
        Return s
    End Function
    Private Function GetOpt_MitarbeiterNr() As Integer
        Dim i As Integer = 0
        Try
            i = c_int(GetTabINI("Optionen", "MitarbeiterNr"))

        Catch ex As Exception
        End Try
        Return i
    End Function
    ''' <summary>
    ''' Same lookup pattern as GetTabINI, but against Tab_Stdrdwerte keyed by field name; returns ""
    ''' on a miss or an error.
    ''' </summary>
    Private Function GetStdwert(sFld) As String
        Dim s As String = ""
        Try
            Dim t As New Tab_Stdrdwerte(sFld)
            If t.NoMatch = False Then
                s = t.Wert
            End If

        Catch ex As Exception
        End Try
        Return s
    End Function
End Class
