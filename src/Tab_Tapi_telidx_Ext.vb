Option Compare Text

''' <summary>
''' The caller lookup in Tapi_telidx. After FindAdresse the inherited fields hold the matched row,
''' or NoMatch is True.
''' </summary>
Public Class Tab_Tapi_telidx_Ext
    Inherits Tab_Tapi_telidx

    ''' <summary>
    ''' A row whose Tel equals sTelNr is an exact match. Failing that, and unless the option
    ''' Tapi_Genau (exact only) is set, sTelNr may be a direct-dial extension of a company's
    ''' collective number: its last digits are dropped one at a time, down to 6 digits, and the
    ''' first row whose Tel equals what is left matches, with bUngenau True.
    ''' </summary>
    Public Function FindAdresse(ByVal sTelNr As String, ByRef bUngenau As Boolean) As Boolean
        bUngenau = False
        Try
            Dim sNr As String = sTelNr
            Do
                ReadByFilter("Tel = '" & Replace(sNr, "'", "''") & "'", "")
                If Not NoMatch Or cEinst.Tapi_Genau Or Len(sNr) <= 6 Then Exit Do
                sNr = Left(sNr, Len(sNr) - 1)
            Loop
            bUngenau = Not NoMatch And sNr <> sTelNr
        Catch ex As Exception
            msgError(ex)
        End Try
        Return Not NoMatch
    End Function
End Class
