Option Compare Text
Option Explicit On
Imports MySql.Data.MySqlClient
Imports MySql.Data.Types
Imports System.Data.OleDb
Imports LanmeDex.modTapi
Imports LanmeDex.modAf

''' <summary>
''' Holds one row of the table named by TableName as properties: Read and ReadByFilter copy the
''' first matching row into them, while Insert and Update write the current values back. Each public
''' call checks dbAdressen.IsMySQL at the moment it runs and passes the work to an Access (OleDb) or
''' a MySQL twin method. Errors are passed to msgError rather than thrown, so callers learn the
''' outcome only from the Boolean result or from NoMatch.
''' </summary>
Public Class Tab_Tapi_telidx
    Public Property DBGrp As String = "ADRESSEN"
    ''' <summary>
    ''' Concatenated unquoted into every SELECT, INSERT and UPDATE statement built below.
    ''' </summary>
    Public Property TableName As String = "Tapi_telidx"
    ''' <summary>
    ''' Set to True at the start of each backend read and to False only once a row has been copied.
    ''' Read and ReadByFilter return its negation. A freshly built object starts at False, so it
    ''' reports a match until a read runs, and Insert and Update never change it.
    ''' </summary>
    Public Property NoMatch As Boolean = False
    ''' <summary>
    ''' Key of the row: Read sets it before querying, and both Update variants use it in their WHERE
    ''' clause. Insert leaves it out of the column list and does not read a new value back, so after
    ''' Insert it keeps whatever value it held before.
    ''' </summary>
    Public Property ID As Integer = 0
    ''' <summary>
    ''' On every write this value is passed through c_left with 50. The other text properties use
    ''' 10, 30, 250, 50 and 50, and the two memo properties are sent unchanged.
    ''' </summary>
    Public Property Tel As String = ""
    Public Property Adressart As String = ""
    Public Property AdressNr As Integer = 0
    Public Property AdressMatchcode As String = ""
    Public Property AdressKurztext As String = ""
    Public Property AdressMemo As String = ""
    Public Property Objekt As String = ""
    Public Property ObjektMemo As String = ""
    Public Property Sachbearbeiter As String = ""

    ''' <summary>
    ''' Leaves every property at its declared default: empty strings, zero numbers and NoMatch
    ''' False.
    ''' </summary>
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Loads the row with the given key at construction. Failures are reported through msgError,
    ''' and the constructor still returns normally, so the caller must check NoMatch to tell whether
    ''' a row was found.
    ''' </summary>
    Public Sub New(ByVal _ID As Integer)
        Dim sFnName As String
        sFnName = "Sub Tab_Tapi_telidx.new " & _ID
        Try

            ID = _ID
            Read(ID)

        Catch excp As Exception
            msgError(excp)
        End Try
    End Sub

    ''' <summary>
    ''' Wraps ReadByFilter with a key filter and no ordering. When no row matches, ID keeps the
    ''' requested value but every other property keeps its previous content, because the read loop
    ''' never assigns them.
    ''' </summary>
    Public Function Read(ByVal _ID As Integer) As Boolean
        Dim sFnName As String
        sFnName = "Function Tab_Tapi_telidx.Read " & _ID
        Try


            ID = _ID
            ' For _ID = 5 the filter text is "ID = 5", which the backend methods append after
            ' WHERE.
            Dim sFilter = "ID = " & ID & ""
            ReadByFilter(sFilter, "")


        Catch excp As Exception
            msgError(excp)
        End Try
        Return Not NoMatch
    End Function
    ''' <summary>
    ''' sFilter is raw WHERE-clause text and sOrderBy raw ORDER BY text, and an empty string leaves
    ''' that clause out. The backend methods' return values are ignored here, so the result comes
    ''' entirely from NoMatch, which they set.
    ''' </summary>
    Public Function ReadByFilter(ByVal sFilter As String, ByVal sOrderBy As String) As Boolean
        Dim sFnName As String
        sFnName = "Function Tab_Tapi_telidx.ReadByFilter " & sFilter
        Try
            If dbAdressen.IsMySQL Then
                ReadByFilterMySQL(sFilter, sOrderBy)
            Else
                ReadByFilterAccess(sFilter, sOrderBy)
            End If

        Catch excp As Exception
            msgError(excp)
        End Try
        Return Not NoMatch
    End Function
    ''' <summary>
    ''' Builds a SELECT, opens the OleDb connection, copies the first row into the properties and
    ''' closes the connection again.
    ''' </summary>
    Private Function ReadByFilterAccess(ByVal sFilter As String, ByVal sOrderBy As String) As Boolean
        Dim sFnName As String
        sFnName = "Function Tab_Tapi_telidx.ReadByFilterAccess " & sFilter
        Try

            ' Reset before anything else so that an early return or an exception leaves the result
            ' at "not found".
            NoMatch = True
            Dim conn As OleDbConnection = dbAdressen.getConnOleDB()
            ' When no connection is available the method returns False without querying.
            If IsNothing(conn) Then Return Not NoMatch

            Using conn
                Dim sSQL As String = "SELECT * FROM " & TableName
                ' Len returns 0 for an empty or Nothing string, which VB treats as False, so no
                ' WHERE clause is added. Any nonzero length counts as True.
                If Len(sFilter) Then
                    ' Every asterisk in the filter becomes a percent sign, including any inside
                    ' quoted literals. For example, "Tel LIKE '0711*'" becomes "Tel LIKE '0711%'".
                    sFilter = Replace(sFilter, "*", "%")
                    sSQL = sSQL & " WHERE " & sFilter
                End If
                If Len(sOrderBy) Then
                    sSQL = sSQL & " ORDER BY " & sOrderBy
                End If

                Using cmd As OleDbCommand = New OleDbCommand(sSQL, conn)
                    Try
                        conn.Open()
                        Dim reader As OleDbDataReader = cmd.ExecuteReader()
                        ' Only the first row is used because of Exit Do. When several rows match,
                        ' sOrderBy decides which one is loaded.
                        Do While reader.Read()
                            ID = col_int(reader, "ID")
                            Tel = col_Str(reader, "Tel", 0)
                            Adressart = col_Str(reader, "Adressart", 0)
                            AdressNr = col_int(reader, "AdressNr")
                            AdressMatchcode = col_Str(reader, "AdressMatchcode", 0)
                            AdressKurztext = col_Str(reader, "AdressKurztext", 0)
                            AdressMemo = col_Str(reader, "AdressMemo", 0)
                            Objekt = col_Str(reader, "Objekt", 0)
                            ObjektMemo = col_Str(reader, "ObjektMemo", 0)
                            Sachbearbeiter = col_Str(reader, "Sachbearbeiter", 0)

                            ' Cleared only after all ten columns have been assigned. If reading a
                            ' column throws, the inner Catch reports it and NoMatch stays True,
                            ' even though some properties have already been overwritten.
                            NoMatch = False
                            Exit Do
                        Loop
                        conn.Close()
                    Catch excp As Exception
                        ' Errors from opening, executing or reading land here. The outer Catch
                        ' only sees failures from building the command or disposing the
                        ' connection.
                        msgError(excp)
                    End Try
                End Using
            End Using
        Catch excp As Exception
            msgError(excp)
        End Try
        Return Not NoMatch
    End Function
    ''' <summary>
    ''' MySQL counterpart of ReadByFilterAccess, with the same SQL building, the same asterisk
    ''' rewrite and the same first-row rule. Both backends receive the caller's filter text
    ''' unchanged, so a filter must be valid in whichever dialect dbAdressen selects.
    ''' </summary>
    Private Function ReadByFilterMySQL(ByVal sFilter As String, ByVal sOrderBy As String) As Boolean
        Dim sFnName As String
        sFnName = "Function Tab_Tapi_telidx.Read " & _ID
        Try


            NoMatch = True
            Dim conn As MySqlConnection = dbAdressen.getConnMySQL()
            If IsNothing(conn) Then Return Not NoMatch

            Using conn
                Dim sSQL As String = "SELECT * FROM " & TableName
                If Len(sFilter) Then
                    sFilter = Replace(sFilter, "*", "%")
                    sSQL = sSQL & " WHERE " & sFilter
                End If
                If Len(sOrderBy) Then
                    sSQL = sSQL & " ORDER BY " & sOrderBy
                End If

                Using cmd As MySqlCommand = New MySqlCommand(sSQL, conn)
                    Try
                        conn.Open()
                        Dim reader As MySqlDataReader = cmd.ExecuteReader()
                        ' As in the Access reader, Exit Do stops after the first row, so sOrderBy
                        ' picks the row when several match.
                        Do While reader.Read()
                            ID = col_int(reader, "ID")
                            Tel = col_Str(reader, "Tel", 0)
                            Adressart = col_Str(reader, "Adressart", 0)
                            AdressNr = col_int(reader, "AdressNr")
                            AdressMatchcode = col_Str(reader, "AdressMatchcode", 0)
                            AdressKurztext = col_Str(reader, "AdressKurztext", 0)
                            AdressMemo = col_Str(reader, "AdressMemo", 0)
                            Objekt = col_Str(reader, "Objekt", 0)
                            ObjektMemo = col_Str(reader, "ObjektMemo", 0)
                            Sachbearbeiter = col_Str(reader, "Sachbearbeiter", 0)

                            NoMatch = False
                            Exit Do
                        Loop
                        conn.Close()
                    Catch excp As Exception
                        msgError(excp)
                    End Try
                End Using
            End Using

        Catch excp As Exception
            msgError(excp)
        End Try
        Return Not NoMatch
    End Function


    ''' <summary>
    ''' True only when the chosen backend executed the INSERT without an exception.
    ''' </summary>
    Public Function Insert() As Boolean
        Dim sFnName As String
        sFnName = "Function Tab_Tapi_telidx.insert "
        Dim RC As Boolean = False
        Try

            If dbAdressen.IsMySQL Then
                RC = InsertMySQL()
            Else
                RC = InsertAccess()
            End If
        Catch excp As Exception
            msgError(excp)
        End Try
        Return RC
    End Function
    ''' <summary>
    ''' Uses positional ? placeholders. OleDb binds parameters by the order in which they are added,
    ''' not by the "@" names, so the Add calls must stay in the same order as the column list.
    ''' </summary>
    Private Function InsertAccess() As Boolean
        Dim sFnName As String
        sFnName = "Function Tab_Tapi_telidx.insertAccess "
        Dim RC As Boolean = False
        Try

            Dim conn As OleDbConnection = dbAdressen.getConnOleDB()
            If IsNothing(conn) Then Return RC
            Using conn
                Dim sSQL As String = "INSERT INTO " & TableName & " " _
                & "([Tel], " _
                & "[Adressart], " _
                & "[AdressNr], " _
                & "[AdressMatchcode], " _
                & "[AdressKurztext], " _
                & "[AdressMemo], " _
                & "[Objekt], " _
                & "[ObjektMemo], " _
                & "[Sachbearbeiter]) " _
                & "VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?)"

                Using cmd As New OleDbCommand(sSQL, conn)

                    cmd.Parameters.Add("@Tel", OleDbType.VarChar).Value = c_left(Tel, 50)
                    cmd.Parameters.Add("@Adressart", OleDbType.VarChar).Value = c_left(Adressart, 10)
                    cmd.Parameters.Add("@AdressNr", OleDbType.Integer).Value = AdressNr
                    cmd.Parameters.Add("@AdressMatchcode", OleDbType.VarChar).Value = c_left(AdressMatchcode, 30)
                    cmd.Parameters.Add("@AdressKurztext", OleDbType.VarChar).Value = c_left(AdressKurztext, 250)
                    ' Memo columns are sent as LongVarChar without passing through c_left.
                    cmd.Parameters.Add("@AdressMemo", OleDbType.LongVarChar).Value = AdressMemo
                    cmd.Parameters.Add("@Objekt", OleDbType.VarChar).Value = c_left(Objekt, 50)
                    cmd.Parameters.Add("@ObjektMemo", OleDbType.LongVarChar).Value = ObjektMemo
                    cmd.Parameters.Add("@Sachbearbeiter", OleDbType.VarChar).Value = c_left(Sachbearbeiter, 50)

                    Try
                        conn.Open()
                        ' ExecuteScalar runs the INSERT and its return value is discarded. Success
                        ' means only that no exception occurred, and the number of affected rows
                        ' is not checked.
                        cmd.ExecuteScalar()
                        conn.Close()
                        RC = True
                    Catch excp As Exception
                        ' ConnectionState.Closed is 0, so any other state converts to True and the
                        ' connection is closed before the error is reported.
                        If conn.State Then conn.Close()
                        msgError(excp)
                    End Try
                End Using
            End Using

        Catch excp As Exception
            msgError(excp)
        End Try
        Return RC
    End Function
    ''' <summary>
    ''' Uses named @ parameters, which MySqlCommand matches by name. AddWithValue takes each
    ''' parameter's type from the .NET value, so AdressNr goes as an integer and the rest as
    ''' strings.
    ''' </summary>
    Private Function InsertMySQL() As Boolean
        Dim sFnName As String
        sFnName = "Function Tab_Tapi_telidx.insertMySQL "
        Dim RC As Boolean = False
        Try

            Dim conn As MySqlConnection = dbAdressen.getConnMySQL()
            If IsNothing(conn) Then Return RC
            Using conn
                Dim sSQL As String = "INSERT INTO " & TableName & " " _
                & "(`Tel`, " _
                & "`Adressart`, " _
                & "`AdressNr`, " _
                & "`AdressMatchcode`, " _
                & "`AdressKurztext`, " _
                & "`AdressMemo`, " _
                & "`Objekt`, " _
                & "`ObjektMemo`, " _
                & "`Sachbearbeiter`) " _
                & "VALUES (@Tel, @Adressart, @AdressNr, @AdressMatchcode, @AdressKurztext, @AdressMemo, @Objekt, @ObjektMemo, @Sachbearbeiter)"

                Using cmd As New MySqlCommand(sSQL, conn)

                    cmd.Parameters.AddWithValue("@Tel", c_left(Tel, 50))
                    cmd.Parameters.AddWithValue("@Adressart", c_left(Adressart, 10))
                    cmd.Parameters.AddWithValue("@AdressNr", AdressNr)
                    cmd.Parameters.AddWithValue("@AdressMatchcode", c_left(AdressMatchcode, 30))
                    cmd.Parameters.AddWithValue("@AdressKurztext", c_left(AdressKurztext, 250))
                    cmd.Parameters.AddWithValue("@AdressMemo", AdressMemo)
                    cmd.Parameters.AddWithValue("@Objekt", c_left(Objekt, 50))
                    cmd.Parameters.AddWithValue("@ObjektMemo", ObjektMemo)
                    cmd.Parameters.AddWithValue("@Sachbearbeiter", c_left(Sachbearbeiter, 50))

                    Try
                        conn.Open()
                        cmd.ExecuteScalar()
                        conn.Close()
                        RC = True
                    Catch excp As Exception
                        If conn.State Then conn.Close()
                        msgError(excp)
                    End Try
                End Using
            End Using

        Catch excp As Exception
            msgError(excp)
        End Try
        Return RC
    End Function
    ''' <summary>
    ''' True only when the chosen backend executed the UPDATE without an exception. The row is
    ''' picked by the current ID.
    ''' </summary>
    Public Function Update() As Boolean
        Dim sFnName As String
        Dim RC As Boolean = False
        sFnName = "Function Tab_Tapi_telidx.update "
        Try

            If dbAdressen.IsMySQL Then
                RC = UpdateMySQL()
            Else
                RC = UpdateAccess()
            End If
        Catch excp As Exception
            msgError(excp)
        End Try
        Return RC
    End Function

    ''' <summary>
    ''' Public, unlike the other backend methods, so a caller can reach the Access path directly
    ''' without the IsMySQL check.
    ''' </summary>
    Public Function UpdateAccess() As Boolean
        Dim sFnName As String
        Dim RC As Boolean = False
        sFnName = "Function Tab_Tapi_telidx.update "
        Try

            Dim conn As OleDbConnection = dbAdressen.getConnOleDB()
            If IsNothing(conn) Then Return RC

            Using conn
                ' The WHERE placeholder is the tenth ?, so its parameter must be added last.
                Dim sSQL As String = "UPDATE " & TableName & " SET " _
                & " [Tel] = ?, " _
                & "[Adressart] = ?, " _
                & "[AdressNr] = ?, " _
                & "[AdressMatchcode] = ?, " _
                & "[AdressKurztext] = ?, " _
                & "[AdressMemo] = ?, " _
                & "[Objekt] = ?, " _
                & "[ObjektMemo] = ?, " _
                & "[Sachbearbeiter] = ? " _
                & " WHERE [ID] = ?"

                Using cmd As New OleDbCommand(sSQL, conn)

                    cmd.Parameters.Add("@Tel", OleDbType.VarChar).Value = c_left(Tel, 50)
                    cmd.Parameters.Add("@Adressart", OleDbType.VarChar).Value = c_left(Adressart, 10)
                    cmd.Parameters.Add("@AdressNr", OleDbType.Integer).Value = AdressNr
                    cmd.Parameters.Add("@AdressMatchcode", OleDbType.VarChar).Value = c_left(AdressMatchcode, 30)
                    cmd.Parameters.Add("@AdressKurztext", OleDbType.VarChar).Value = c_left(AdressKurztext, 250)
                    cmd.Parameters.Add("@AdressMemo", OleDbType.LongVarChar).Value = AdressMemo
                    cmd.Parameters.Add("@Objekt", OleDbType.VarChar).Value = c_left(Objekt, 50)
                    cmd.Parameters.Add("@ObjektMemo", OleDbType.LongVarChar).Value = ObjektMemo
                    cmd.Parameters.Add("@Sachbearbeiter", OleDbType.VarChar).Value = c_left(Sachbearbeiter, 50)
                    ' Added last to match the position of the WHERE placeholder.
                    cmd.Parameters.Add("@ID", OleDbType.Integer).Value = ID

                    Try
                        conn.Open()
                        ' A statement that matches no row still counts as success. For example, on
                        ' a new object with ID 0 nothing changes, yet the method returns True if
                        ' no row has ID 0.
                        cmd.ExecuteScalar()
                        conn.Close()
                        RC = True
                    Catch excp As Exception
                        If conn.State Then conn.Close()
                        msgError(excp)
                    End Try
                End Using
            End Using

        Catch excp As Exception
            msgError(excp)
        End Try
        Return RC
    End Function
    ''' <summary>
    ''' MySQL twin of UpdateAccess. The named placeholders make the parameter order irrelevant here,
    ''' but every name in the SQL text must have a matching AddWithValue call.
    ''' </summary>
    Private Function UpdateMySQL() As Boolean
        Dim sFnName As String
        Dim RC As Boolean = False
        sFnName = "Function Tab_Tapi_telidx.update "
        Try

            Dim conn As MySqlConnection = dbAdressen.getConnMySQL()
            If IsNothing(conn) Then Return RC
            Using conn
                Dim sSQL As String = "UPDATE " & TableName & " SET " _
                 & " `Tel`=@Tel, " _
                & "`Adressart`=@Adressart, " _
                & "`AdressNr`=@AdressNr, " _
                & "`AdressMatchcode`=@AdressMatchcode, " _
                & "`AdressKurztext`=@AdressKurztext, " _
                & "`AdressMemo`=@AdressMemo, " _
                & "`Objekt`=@Objekt, " _
                & "`ObjektMemo`=@ObjektMemo, " _
                & "`Sachbearbeiter`=@Sachbearbeiter " _
                & " WHERE ID = @ID"

                Using cmd As New MySqlCommand(sSQL, conn)

                    cmd.Parameters.AddWithValue("@Tel", c_left(Tel, 50))
                    cmd.Parameters.AddWithValue("@Adressart", c_left(Adressart, 10))
                    cmd.Parameters.AddWithValue("@AdressNr", AdressNr)
                    cmd.Parameters.AddWithValue("@AdressMatchcode", c_left(AdressMatchcode, 30))
                    cmd.Parameters.AddWithValue("@AdressKurztext", c_left(AdressKurztext, 250))
                    cmd.Parameters.AddWithValue("@AdressMemo", AdressMemo)
                    cmd.Parameters.AddWithValue("@Objekt", c_left(Objekt, 50))
                    cmd.Parameters.AddWithValue("@ObjektMemo", ObjektMemo)
                    cmd.Parameters.AddWithValue("@Sachbearbeiter", c_left(Sachbearbeiter, 50))
                    ' Selects the row to change. If ID has no matching row, the update affects
                    ' nothing.
                    cmd.Parameters.AddWithValue("@ID", ID)

                    Try
                        conn.Open()
                        ' As in the other writers, the result of ExecuteScalar is ignored and the
                        ' affected-row count is not checked.
                        cmd.ExecuteScalar()
                        conn.Close()
                        RC = True
                    Catch excp As Exception
                        ' Closes the connection whenever it is not in the Closed state (value 0),
                        ' then reports the error.
                        If conn.State Then conn.Close()
                        msgError(excp)
                    End Try
                End Using
            End Using

        Catch excp As Exception
            msgError(excp)
        End Try
        Return RC
    End Function

End Class
