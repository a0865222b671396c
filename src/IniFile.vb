Option Compare Text

''' <summary>
''' The Windows-style settings file hw2000.ini of the Handwerk folder: where the databases are. With
''' [SQLServer] Aktiviert=1 they are on the MySQL server named there, else they are Access files.
''' </summary>
Public Class IniFile
    Public Property ReadOK As Boolean = False
    Public Property SQLServerAktiviert As Boolean = False
    ''' <summary>
    ''' The folder of adressen.mdb, with its closing separator; the folder of hw2000.ini when the
    ''' file names none.
    ''' </summary>
    Public Property PathAdressenMDB As String = ""
    Public Property DBEngineVersion As String = ""

    Private ReadOnly Werte As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

    Public Sub New(ByVal sFile As String)
        Try
            If Not IO.File.Exists(sFile) Then Exit Try
            Dim sGrp As String = ""
            For Each sLine As String In IO.File.ReadAllLines(sFile, Text.Encoding.Default)
                sLine = Trim(sLine)
                Dim iIs As Integer = InStr(sLine, "=")
                If sLine Like "[[]*]" Then
                    sGrp = Mid(sLine, 2, Len(sLine) - 2)
                ElseIf iIs > 1 And Not sLine Like ";*" Then
                    Werte(sGrp & "|" & Trim(Left(sLine, iIs - 1))) = Trim(Mid(sLine, iIs + 1))
                End If
            Next
            SQLServerAktiviert = c_bool(Wert("SQLServer", "Aktiviert"))
            PathAdressenMDB = Wert("Access", "PathAdressenMDB")
            If PathAdressenMDB = "" Then PathAdressenMDB = Left(sFile, sFile.LastIndexOfAny({"\"c, "/"c}) + 1)
            DBEngineVersion = Wert("Access", "DBEngineVersion")
            ReadOK = True
        Catch ex As Exception
            msgError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The value of sVar in the group [sGrp], or "" when the file has none.
    ''' </summary>
    Private Function Wert(ByVal sGrp As String, ByVal sVar As String) As String
        Dim s As String = ""
        Werte.TryGetValue(sGrp & "|" & sVar, s)
        Return If(s, "")
    End Function

    ''' <summary>
    ''' The connection string for one database (HWINI, Adressen or Daten) on the MySQL server.
    ''' </summary>
    Public Function GetConnStrMySQL(ByVal sDatabase As String) As String
        Return "Server=" & Wert("SQLServer", "Server") & ";Port=" & Wert("SQLServer", "Port") &
            ";Database=" & sDatabase & ";Uid=" & Wert("SQLServer", "User") &
            ";Pwd=" & Wert("SQLServer", "Passwort") & ";"
    End Function
End Class
