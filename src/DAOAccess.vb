''' <summary>
''' Opens two Access databases through a late-bound DAO engine and hands out dynaset recordsets from
''' them. The constructor opens hwini.mdb from the Einst path, and opens adressen.mdb only when SQL
''' Server is not enabled. The table-name overload of rs_open maps a table to one of these databases
''' and builds a SELECT statement, then delegates to the database-name overload, which runs the
''' query.
''' </summary>
Public Class DAOAccess

    ''' <summary>
    ''' DAO's dynaset type, passed to OpenRecordset so the recordsets can be updated.
    ''' </summary>
    Const dbOpenDynaset = 2
    Private cEinst As Einst

    Private dbini As Object
    Private dbAdressen As Object
    Public Sub New(ByVal _einst As Einst)
        Try


            cEinst = _einst
            OpenDBs()
        Catch ex As Exception

        End Try
    End Sub
    Private Function OpenDBs() As Object

        ' Becomes True only after adressen.mdb opens, so with SQL Server enabled it stays False
        ' even though hwini.mdb is open.
        OpenDBs = False

        Try

            Dim DBEngine As Object

            DBEngine = CreateObject("DAO.DBEngine." & cIniFile.DBEngineVersion)

            dbini = DBEngine.OpenDatabase(cEinst.PathHandwerk & "hwini.mdb")


            If cIniFile.SQLServerAktiviert = False Then
                dbAdressen = DBEngine.OpenDatabase(cIniFile.PathAdressenMDB & "adressen.mdb")
                If Not dbAdressen Is Nothing Then OpenDBs = True
            End If

        Catch ex As Exception
            msgError(ex)
        End Try
    End Function

    Public Function rs_open(ByRef rs As Object, ByVal sTab As String, ByVal sFilter As String, ByVal sOrder As String) As Boolean
        Try

            Dim sDB, sSql As String

            sDB = ""

            ' Table names are matched case-sensitively, and an unknown table shows a message and
            ' returns False without running a query.
            Select Case sTab
                Case "ini", "TAPI_Anrufe", "TAPI_Events"
                    sDB = "hwini"
                Case "TAPI_AnrufeServer", "TAPI_TelIdx", "Mitarb"
                    sDB = "Adressen"
                Case Else
                    MsgBox(sTab & " nicht unterstützt (access.rs_open)")
            End Select

            If Len(sDB) Then

                sSql = "Select * From " & sTab
                ' Filter and order text are appended verbatim: for example, "Mitarb" with filter
                ' "ID=5" becomes "Select * From Mitarb where ID=5".
                If Len(sFilter) Then sSql = sSql & " where " & sFilter
                If Len(sOrder) Then sSql = sSql & " Order By " & sOrder


                rs_open = rs_open(rs, sDB, sSql)

            End If


        Catch ex As Exception

        End Try
    End Function
    Public Function rs_open(ByRef rs As Object, ByVal sDB As String, ByVal sql As String) As Boolean

        Dim b As Boolean = False

        Try

            Select Case True

                Case sDB.Equals("HWINI", StringComparison.CurrentCultureIgnoreCase)
                    rs = dbini.OpenRecordset(sql, dbOpenDynaset)


                ' With SQL Server enabled, dbAdressen is never opened, so this call fails and the
                ' error handler reports it, and the function returns False.
                Case sDB.Equals("Adressen", StringComparison.CurrentCultureIgnoreCase)
                    rs = dbAdressen.OpenRecordset(sql, dbOpenDynaset)

                Case Else
                    MsgBox(sDB & " nicht unterstützt (access.rs_open)")
            End Select

            If Not IsNothing(rs) Then b = True

        Catch ex As Exception
            msgError(ex)
        End Try

        Return b

    End Function

End Class
