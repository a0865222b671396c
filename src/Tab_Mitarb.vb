' Holds one row of the Mitarb table (Nr, Grp, Matchcode, Name1, Buero) in its properties and moves
' it to and from either an OleDb or a MySQL database. Each public operation checks
' dbAdressen.IsMySQL and passes the work to the matching backend method. Each backend method gets
' a connection from dbAdressen, runs one command, then closes it. Reads fill the properties and
' set NoMatch, while Insert and Update write whatever the properties hold, with Update keyed by
' Nr, so a record is normally read or filled in before it is saved. Exceptions are passed to
' msgError instead of thrown, so callers have to check the Boolean results.
Option Compare Text
Imports MySql.Data.MySqlClient
Imports System.Data.OleDb

Public Class Tab_Mitarb
    Public Property DBGrp As String = "ADRESSEN"
    ''' <summary>
    ''' Every SELECT, INSERT and UPDATE here puts this name into its SQL text, so changing it sends
    ''' all reads and writes to another table.
    ''' </summary>
    Public Property TableName As String = "Mitarb"
    ''' <summary>
    ''' Each read sets this to True first and back to False only after copying a row, and Read and
    ''' ReadByFilter return its negation; before any read it stays False.
    ''' </summary>
    Public Property NoMatch As Boolean = False
    ''' <summary>
    ''' Read looks a row up by this key and Update uses it in its WHERE clause, so Update never
    ''' changes it; Insert stores it as given.
    ''' </summary>
    Public Property Nr As Integer = 0
    Public Property Grp As String = ""
    Public Property Matchcode As String = ""
    Public Property Name1 As String = ""
    Public Property Buero As String = ""


    ''' <summary>
    ''' Leaves every property at its default so the caller can fill them before calling Insert.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Loads the row with key _Nr when the object is created; a failure does not throw, so check
    ''' NoMatch afterwards.
    ''' </summary>
    Public Sub New(_Nr As Integer)
        Dim sFuncName As String
        sFuncName = "Sub Tab_Mitarb.new " & _Nr
        Try
            Nr = _Nr
            Read(Nr)
        Catch ex As Exception
            msgError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Builds a filter such as "Nr = 42" for _Nr = 42 and returns True when a row was found; with
    ''' no match, Nr keeps the requested value while the other properties keep their earlier
    ''' contents.
    ''' </summary>
    Public Function Read(_Nr As Integer) As Boolean
        Dim sFuncName As String
        sFuncName = "Function Tab_Mitarb.Read " & _Nr
        Try
            Nr = _Nr
            Dim sFilter As String = "Nr = " & Nr & ""
            ReadByFilter(sFilter)
        Catch ex As Exception
            msgError(ex)
        End Try
        Return Not NoMatch
    End Function


    ''' <summary>
    ''' sFilter is the text of an SQL WHERE clause without the keyword itself, and an empty string
    ''' selects the whole table; the result is True when a row was copied into the properties.
    ''' </summary>
    Public Function ReadByFilter(sFilter As String) As Boolean
        Dim sFuncName As String
        sFuncName = "Function Tab_Mitarb.ReadByFilter " & sFilter
        Try
            If dbAdressen.IsMySQL Then
                ReadByFilterMySQL(sFilter)
            Else
                ReadByFilterAccess(sFilter)
            End If
        Catch ex As Exception
            msgError(ex)
        End Try
        Return Not NoMatch
    End Function

    ''' <summary>
    ''' Copies only the first row the query returns; with no ORDER BY, the database decides which
    ''' matching row comes first.
    ''' </summary>
    Private Function ReadByFilterAccess(sFilter As String) As Boolean
        Dim sFuncName As String
        sFuncName = "Function Tab_Mitarb.ReadByFilterAccess " & sFilter
        Try
            ' Set before connecting, so a missing connection or a failed query ends as "no match".
            NoMatch = True

            Dim oConn As OleDbConnection = dbAdressen.getConnOleDB()
            ' When no connection is available nothing is queried and the function returns False.
            If IsNothing(oConn) Then
            Else
                Using oConn
                    Dim sql As String = "SELECT * FROM " & TableName
                    ' Len returns a number that is converted to Boolean, so any non-empty filter
                    ' adds a WHERE clause.
                    If Len(sFilter) Then
                        ' Lets callers write * as a wildcard; "Matchcode LIKE 'MU*'" becomes
                        ' "Matchcode LIKE 'MU%'". Every * in the filter is replaced, not only
                        ' those inside LIKE patterns.
                        sFilter = Replace(sFilter, "*", "%")
                        sql = sql & " WHERE " & sFilter
                    End If
                    Using cmd As New OleDbCommand(sql, oConn)
                        Try
                            oConn.Open()
                            Dim rdr As OleDbDataReader = cmd.ExecuteReader
                            While rdr.Read
                                Nr = col_int(rdr, "Nr")
                                Grp = col_Str(rdr, "Grp", 0)
                                Matchcode = col_Str(rdr, "Matchcode", 0)
                                Name1 = col_Str(rdr, "Name1", 0)
                                Buero = col_Str(rdr, "Buero", 0)

                                NoMatch = False
                                ' Stops after the first row, so further matches are ignored.
                                Exit While
                            End While
                            ' Skipped when an exception is thrown, but the enclosing Using still
                            ' disposes the connection.
                            oConn.Close()
                        Catch ex As Exception
                            msgError(ex)
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex)
        End Try
        Return Not NoMatch
    End Function


    ''' <summary>
    ''' Same steps as ReadByFilterAccess, using MySqlConnection and MySqlCommand.
    ''' </summary>
    Private Function ReadByFilterMySQL(sFilter As String) As Boolean
        Dim sFuncName As String
        sFuncName = "Function Tab_Mitarb.Read " & _Nr
        Try
            NoMatch = True

            Dim oConn As MySqlConnection = dbAdressen.getConnMySQL()
            If IsNothing(oConn) Then
            Else
                Using oConn
                    Dim sql As String = "SELECT * FROM " & TableName
                    If Len(sFilter) Then
                        sFilter = Replace(sFilter, "*", "%")
                        sql = sql & " WHERE " & sFilter
                    End If
                    Using cmd As New MySqlCommand(sql, oConn)
                        Try
                            oConn.Open()
                            Dim rdr As MySqlDataReader = cmd.ExecuteReader
                            While rdr.Read
                                Nr = col_int(rdr, "Nr")
                                Grp = col_Str(rdr, "Grp", 0)
                                Matchcode = col_Str(rdr, "Matchcode", 0)
                                Name1 = col_Str(rdr, "Name1", 0)
                                Buero = col_Str(rdr, "Buero", 0)

                                NoMatch = False
                                Exit While
                            End While
                            oConn.Close()
                        Catch ex As Exception
                            msgError(ex)
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex)
        End Try
        Return Not NoMatch
    End Function

    ''' <summary>
    ''' Returns True when the backend command ran without an exception.
    ''' </summary>
    Public Function Insert() As Boolean
        Dim sFuncName As String
        sFuncName = "Function Tab_Mitarb.insert "
        Dim bRet As Boolean = False
        Try
            If dbAdressen.IsMySQL Then
                bRet = InsertMySQL()
            Else
                bRet = InsertAccess()
            End If
        Catch ex As Exception
            msgError(ex)
        End Try
        Return bRet
    End Function

    Private Function InsertAccess() As Boolean
        Dim sFuncName As String
        sFuncName = "Function Tab_Mitarb.insertAccess "
        Dim bRet As Boolean = False
        Try
            Dim oConn As OleDbConnection = dbAdressen.getConnOleDB()
            If IsNothing(oConn) Then
            Else
                Using oConn
                    Dim cmdStr As String
                    ' OleDb binds ? placeholders by position and ignores parameter names, so the
                    ' Add calls below must follow this column order.
                    cmdStr = "INSERT INTO " & TableName & " ([Nr], [Grp], [Matchcode], [Name1], [Buero]) VALUES (?, ?, ?, ?, ?)"
                    Using cmd As New OleDbCommand(cmdStr, oConn)
                        cmd.Parameters.Add("@Nr", OleDbType.Integer).Value = Nr
                        ' The text values go through c_left with the lengths 50, 30, 40 and 50;
                        ' keep them the same as in the update methods.
                        cmd.Parameters.Add("@Grp", OleDbType.VarChar).Value = c_left(Grp, 50)
                        cmd.Parameters.Add("@Matchcode", OleDbType.VarChar).Value = c_left(Matchcode, 30)
                        cmd.Parameters.Add("@Name1", OleDbType.VarChar).Value = c_left(Name1, 40)
                        cmd.Parameters.Add("@Buero", OleDbType.VarChar).Value = c_left(Buero, 50)
                        Try
                            oConn.Open()
                            ' The INSERT returns no result set, so the value of ExecuteScalar is
                            ' thrown away; success is judged only by the lack of an exception.
                            cmd.ExecuteScalar()
                            oConn.Close()

                            bRet = True

                        Catch ex As Exception
                            ' ConnectionState.Closed is 0, so any other state counts as True here
                            ' and the connection is closed.
                            If oConn.State Then oConn.Close()
                            msgError(ex)
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex)
        End Try
        Return bRet
    End Function
    Private Function InsertMySQL() As Boolean
        Dim sFuncName As String
        sFuncName = "Function Tab_Mitarb.insertMySQL "
        Dim bRet As Boolean = False
        Try
            Dim oConn As MySqlConnection = dbAdressen.getConnMySQL()
            If IsNothing(oConn) Then
            Else
                Using oConn
                    Dim cmdStr As String
                    ' Backticks quote the MySQL column names, and the @ placeholders are bound by
                    ' name.
                    cmdStr = "INSERT INTO " & TableName & " (`Nr`, `Grp`, `Matchcode`, `Name1`, `Buero`) VALUES (@Nr, @Grp, @Matchcode, @Name1, @Buero)"
                    Using cmd As New MySqlCommand(cmdStr, oConn)
                        ' AddWithValue takes the parameter type from the value itself, an Integer
                        ' for Nr and strings for the rest.
                        cmd.Parameters.AddWithValue("@Nr", Nr)
                        cmd.Parameters.AddWithValue("@Grp", c_left(Grp, 50))
                        cmd.Parameters.AddWithValue("@Matchcode", c_left(Matchcode, 30))
                        cmd.Parameters.AddWithValue("@Name1", c_left(Name1, 40))
                        cmd.Parameters.AddWithValue("@Buero", c_left(Buero, 50))
                        Try
                            oConn.Open()
                            cmd.ExecuteScalar()
                            oConn.Close()

                            bRet = True

                        Catch ex As Exception
                            If oConn.State Then oConn.Close()
                            msgError(ex)
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex)
        End Try
        Return bRet
    End Function

    ''' <summary>
    ''' Writes Grp, Matchcode, Name1 and Buero to the row whose key equals Nr. The affected row
    ''' count is not checked, so when no row has that key the result is still True.
    ''' </summary>
    Public Function Update() As Boolean
        Dim sFuncName As String
        sFuncName = "Function Tab_Mitarb.update "
        Dim bRet As Boolean = False
        Try
            If dbAdressen.IsMySQL Then
                bRet = UpdateMySQL()
            Else
                bRet = UpdateAccess()
            End If
        Catch ex As Exception
            msgError(ex)
        End Try
        Return bRet
    End Function

    Public Function UpdateAccess() As Boolean
        Dim sFuncName As String
        sFuncName = "Function Tab_Mitarb.update "
        Dim bRet As Boolean = False
        Try
            Dim oConn As OleDbConnection = dbAdressen.getConnOleDB()
            If IsNothing(oConn) Then
            Else
                Using oConn
                    ' Square brackets quote the Access column names; the four SET placeholders
                    ' come before the WHERE placeholder.
                    Dim cmdStr = "UPDATE " & TableName & " SET " &
                             " [Grp] = ?, [Matchcode] = ?, [Name1] = ?, [Buero] = ? " &
                                          " WHERE [Nr] = ?"

                    Using cmd As New OleDbCommand(cmdStr, oConn)
                        cmd.Parameters.Add("@Grp", OleDbType.VarChar).Value = c_left(Grp, 50)
                        cmd.Parameters.Add("@Matchcode", OleDbType.VarChar).Value = c_left(Matchcode, 30)
                        cmd.Parameters.Add("@Name1", OleDbType.VarChar).Value = c_left(Name1, 40)
                        cmd.Parameters.Add("@Buero", OleDbType.VarChar).Value = c_left(Buero, 50)
                        ' Must come last to match the order of the ? placeholders.
                        cmd.Parameters.Add("@Nr", OleDbType.Integer).Value = Nr
                        Try
                            oConn.Open()
                            cmd.ExecuteScalar()
                            oConn.Close()

                            bRet = True

                        Catch ex As Exception
                            If oConn.State Then oConn.Close()
                            msgError(ex)
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex)
        End Try
        Return bRet
    End Function

    ''' <summary>
    ''' Same steps as UpdateAccess, using MySQL with named parameters.
    ''' </summary>
    Private Function UpdateMySQL() As Boolean
        Dim sFuncName As String
        sFuncName = "Function Tab_Mitarb.update "
        Dim bRet As Boolean = False
        Try
            Dim oConn As MySqlConnection = dbAdressen.getConnMySQL()
            If IsNothing(oConn) Then
            Else
                Using oConn
                    Dim cmdStr = "UPDATE " & TableName & " SET " &
                             " `Grp`=@Grp, `Matchcode`=@Matchcode, `Name1`=@Name1, `Buero`=@Buero " &
                                          " WHERE Nr = @Nr"

                    Using cmd As New MySqlCommand(cmdStr, oConn)
                        cmd.Parameters.AddWithValue("@Grp", c_left(Grp, 50))
                        cmd.Parameters.AddWithValue("@Matchcode", c_left(Matchcode, 30))
                        cmd.Parameters.AddWithValue("@Name1", c_left(Name1, 40))
                        cmd.Parameters.AddWithValue("@Buero", c_left(Buero, 50))
                        ' Because MySQL binds these parameters by name, their order here does not
                        ' matter, unlike the OleDb version.
                        cmd.Parameters.AddWithValue("@Nr", Nr)
                        Try
                            oConn.Open()
                            cmd.ExecuteScalar()
                            oConn.Close()

                            bRet = True

                        Catch ex As Exception
                            If oConn.State Then oConn.Close()
                            msgError(ex)
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex)
        End Try
        Return bRet
    End Function
End Class
