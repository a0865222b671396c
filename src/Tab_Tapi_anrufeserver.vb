' Maps one row of a call table to the properties below, so a caller can load a record, change its
' fields and write it back. Read, ReadByFilter, Insert and Update each check dbAdressen.IsMySQL
' and then run either an OleDb (Jet) variant or a MySQL variant, and both variants use the same
' columns. The properties are the shared state: reads fill them, and writes take their values from
' them. Update finds its row by ID, so ID must first be set by Read, by a filtered read or by
' Insert. Errors go to msgError instead of being thrown, and callers see the outcome only as a
' Boolean result or through NoMatch.
Option Compare Text

Imports System.Data.OleDb
Imports MySql.Data.MySqlClient

Public Class Tab_Tapi_anrufeserver
    Property DBGrp As String = "ADRESSEN"
    ''' <summary>
    ''' This value is placed straight into every SELECT, INSERT and UPDATE string, so changing it
    ''' sends all reads and writes to another table.
    ''' </summary>
    Property TableName As String = "Tapi_anrufeserver"
    ''' <summary>
    ''' Each read sets this to True before it connects and clears it only when a row is read. A
    ''' failed connection or query therefore counts as no match.
    ''' </summary>
    Property NoMatch As Boolean = False
    ''' <summary>
    ''' Stays 0 until a read or an Insert sets it, and Update uses it as the WHERE key.
    ''' </summary>
    Property ID As Integer = 0
    Property AnrufNr As String = ""
    Property KzAngenommen As Boolean = False
    Property NameAngenommen As String = ""
    Property Bemerkungen As String = ""
    Property KzUebernommen As Boolean = False
    Property KzNeu As Boolean = False


    Sub New()
    End Sub

    ''' <summary>
    ''' Loads the record at once, but a constructor cannot return a result, so the caller must check
    ''' NoMatch to know whether a row was found.
    ''' </summary>
    Sub New(_ID As Integer)
        Dim conBez As String = "Sub Tab_Tapi_anrufeserver.new " & _ID
        Try
            ID = _ID
            Read(ID)
        Catch ex As Exception
            msgError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Builds a filter such as "ID = 42" and delegates to ReadByFilter. It returns True only when
    ''' that row exists.
    ''' </summary>
    Function Read(_ID As Integer) As Boolean
        Dim conBez As String = "Function Tab_Tapi_anrufeserver.Read " & _ID
        Try
            ID = _ID
            Dim curSQLFilter As String = "ID = " & ID & ""
            ReadByFilter(curSQLFilter)
        Catch ex As Exception
            msgError(ex)
        End Try
        Return Not NoMatch
    End Function

    ''' <summary>
    ''' sFilter is raw WHERE text and sOrderBy is raw ORDER BY text, and both are inserted without
    ''' change apart from the wildcard swap. The result is the negation of NoMatch.
    ''' </summary>
    Function ReadByFilter(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim conBez As String = "Function Tab_Tapi_anrufeserver.ReadByFilter " & sFilter
        Try
            If dbAdressen.IsMySQL = True Then
                ReadByFilterMySQL(sFilter, sOrderBy)
            Else
                ReadByFilterAccess(sFilter, sOrderBy)
            End If
        Catch ex As Exception
            msgError(ex)
        End Try
        Return Not NoMatch
    End Function

    ''' <summary>
    ''' Copies only the first matching row into the properties. On a miss the properties are not
    ''' reset, so they keep the values from any earlier record.
    ''' </summary>
    Private Function ReadByFilterAccess(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim conBez As String = "Function Tab_Tapi_anrufeserver.ReadByFilterAccess " & sFilter

        Try
            NoMatch = True
            Dim con As OleDbConnection = dbAdressen.getConnOleDB()
            If IsNothing(con) = False Then
                Using con
                    Dim sSQLBefehl As String = "SELECT * FROM " & TableName
                    ' Len returns a number that converts to True when it is nonzero. An empty
                    ' filter therefore selects the whole table and takes its first row.
                    If Len(sFilter) Then
                        ' Turns Access-style wildcards into SQL ones. For example "AnrufNr LIKE
                        ' '0711*'" becomes "AnrufNr LIKE '0711%'". Every asterisk is replaced,
                        ' including any inside literal values.
                        sFilter = Replace(sFilter, "*", "%")
                        sSQLBefehl &= " WHERE " & sFilter
                    End If
                    If Len(sOrderBy) Then
                        sSQLBefehl &= " ORDER BY " & sOrderBy
                    End If
                    Using cmd As OleDb.OleDbCommand = New OleDb.OleDbCommand(sSQLBefehl, con)
                        Try
                            con.Open()
                            Dim rs As OleDbDataReader = cmd.ExecuteReader()
                            ' Exit While stops after the first row. When several rows match,
                            ' sOrderBy decides which one is loaded.
                            While rs.Read
                                ID = col_int(rs, "ID")
                                AnrufNr = col_Str(rs, "AnrufNr", 0)
                                KzAngenommen = col_bool(rs, "KzAngenommen")
                                NameAngenommen = col_Str(rs, "NameAngenommen", 0)
                                Bemerkungen = col_Str(rs, "Bemerkungen", 0)
                                KzUebernommen = col_bool(rs, "KzUebernommen")
                                KzNeu = col_bool(rs, "KzNeu")
                                NoMatch = False
                                Exit While
                            End While
                            con.Close()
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
    ''' Uses the same filter handling, single-row rule and NoMatch handling as the OleDb reader, but
    ''' through a MySQL connection and reader.
    ''' </summary>
    Private Function ReadByFilterMySQL(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim conBez As String = "Function Tab_Tapi_anrufeserver.Read " & _ID

        Try
            NoMatch = True
            Dim con As MySqlConnection = dbAdressen.getConnMySQL()
            If IsNothing(con) = False Then
                Using con
                    Dim sSQLBefehl As String = "SELECT * FROM " & TableName
                    If Len(sFilter) Then
                        ' Swaps the wildcards in the same way as the OleDb path, so a filter
                        ' written with '*' works on either database.
                        sFilter = Replace(sFilter, "*", "%")
                        sSQLBefehl &= " WHERE " & sFilter
                    End If
                    If Len(sOrderBy) Then
                        sSQLBefehl &= " ORDER BY " & sOrderBy
                    End If
                    Using cmd As MySqlCommand = New MySqlCommand(sSQLBefehl, con)
                        Try
                            con.Open()
                            Dim rs As MySqlDataReader = cmd.ExecuteReader()
                            While rs.Read
                                ID = col_int(rs, "ID")
                                AnrufNr = col_Str(rs, "AnrufNr", 0)
                                KzAngenommen = col_bool(rs, "KzAngenommen")
                                NameAngenommen = col_Str(rs, "NameAngenommen", 0)
                                Bemerkungen = col_Str(rs, "Bemerkungen", 0)
                                KzUebernommen = col_bool(rs, "KzUebernommen")
                                KzNeu = col_bool(rs, "KzNeu")
                                NoMatch = False
                                Exit While
                            End While
                            con.Close()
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
    ''' ID is not in the column list, so the database assigns it. ID is then replaced by the
    ''' new key.
    ''' </summary>
    Function Insert() As Boolean
        ' Returns False when the chosen variant fails or throws. ID is assigned only after the
        ' INSERT has run without error.
        Dim conBez As String = "Function Tab_Tapi_anrufeserver.insert "
        Dim ret As Boolean = False
        Try
            If dbAdressen.IsMySQL = True Then
                ret = InsertMySQL()
            Else
                ret = InsertAccess()
            End If
        Catch ex As Exception
            msgError(ex)
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' OleDb matches '?' placeholders by position and ignores the parameter names. The order of the
    ''' Add calls must therefore follow the column list in the SQL.
    ''' </summary>
    Private Function InsertAccess() As Boolean
        Dim conBez As String = "Function Tab_Tapi_anrufeserver.insertAccess "
        Dim ret As Boolean = False
        Try
            Dim con As OleDbConnection = dbAdressen.getConnOleDB()
            If IsNothing(con) = False Then
                Using con
                    Dim sqlCmd As String = "INSERT INTO " & TableName & " ([AnrufNr], [KzAngenommen], [NameAngenommen], [Bemerkungen], [KzUebernommen], [KzNeu]) VALUES (?, ?, ?, ?, ?, ?)"

                    Using cmd As OleDbCommand = New OleDbCommand(sqlCmd, con)
                        ' Both short text fields go through c_left with a limit of 50. Bemerkungen
                        ' is sent as LongVarChar without that call.
                        cmd.Parameters.Add("@AnrufNr", OleDbType.VarChar).Value = c_left(AnrufNr, 50)
                        cmd.Parameters.Add("@KzAngenommen", OleDbType.Boolean).Value = KzAngenommen
                        cmd.Parameters.Add("@NameAngenommen", OleDbType.VarChar).Value = c_left(NameAngenommen, 50)
                        cmd.Parameters.Add("@Bemerkungen", OleDbType.LongVarChar).Value = Bemerkungen
                        cmd.Parameters.Add("@KzUebernommen", OleDbType.Boolean).Value = KzUebernommen
                        cmd.Parameters.Add("@KzNeu", OleDbType.Boolean).Value = KzNeu
                        Try
                            con.Open()
                            cmd.ExecuteNonQuery()
                            ' Jet runs one statement per command; the new key comes from the same
                            ' connection.
                            ID = c_int(New OleDbCommand("SELECT @@IDENTITY", con).ExecuteScalar())
                            con.Close()
                            ret = True
                        Catch ex As Exception
                            ' ConnectionState converts to Boolean here. Closed is 0, so the
                            ' connection is closed only when it is in some other state.
                            If con.State Then con.Close()
                            msgError(ex)
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex)
        End Try
        Return ret
    End Function

    Private Function InsertMySQL() As Boolean
        Dim conBez As String = "Function Tab_Tapi_anrufeserver.insertMySQL "
        Dim ret As Boolean = False
        Try
            Dim con As MySqlConnection = dbAdressen.getConnMySQL()
            If IsNothing(con) = False Then
                Using con
                    ' Sends two statements in one command. The INSERT returns no rows, so
                    ' ExecuteScalar reads the value of LAST_INSERT_ID, which MySQL tracks for each
                    ' connection and therefore refers to this insert.
                    Dim sqlCmd As String = "INSERT INTO " & TableName & " (`AnrufNr`, `KzAngenommen`, `NameAngenommen`, `Bemerkungen`, `KzUebernommen`, `KzNeu`) VALUES (@AnrufNr, @KzAngenommen, @NameAngenommen, @Bemerkungen, @KzUebernommen, @KzNeu); SELECT LAST_INSERT_ID()"

                    Using cmd As MySqlCommand = New MySqlCommand(sqlCmd, con)
                        ' AddWithValue takes each parameter type from the .NET value, so the flags
                        ' are sent as Booleans and the text as strings. The names must match the @
                        ' placeholders, but their order does not matter.
                        cmd.Parameters.AddWithValue("@AnrufNr", c_left(AnrufNr, 50))
                        cmd.Parameters.AddWithValue("@KzAngenommen", KzAngenommen)
                        cmd.Parameters.AddWithValue("@NameAngenommen", c_left(NameAngenommen, 50))
                        cmd.Parameters.AddWithValue("@Bemerkungen", Bemerkungen)
                        cmd.Parameters.AddWithValue("@KzUebernommen", KzUebernommen)
                        cmd.Parameters.AddWithValue("@KzNeu", KzNeu)
                        Try
                            con.Open()
                            ' c_int turns the scalar result into the Integer that becomes the new
                            ' ID.
                            ID = c_int(cmd.ExecuteScalar())
                            con.Close()
                            ret = True
                        Catch ex As Exception
                            If con.State Then con.Close()
                            msgError(ex)
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex)
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' Writes all six data columns from the current properties into the row whose key equals ID.
    ''' The affected row count is not checked, so True means only that no exception occurred.
    ''' </summary>
    Function Update() As Boolean
        Dim conBez As String = "Function Tab_Tapi_anrufeserver.update "
        Dim ret As Boolean = False
        Try
            If dbAdressen.IsMySQL = True Then
                ret = UpdateMySQL()
            Else
                ret = UpdateAccess()
            End If
        Catch ex As Exception
            msgError(ex)
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' Uses the same positional '?' rules as InsertAccess, with one extra placeholder for the WHERE
    ''' key.
    ''' </summary>
    Function UpdateAccess() As Boolean
        Dim conBez As String = "Function Tab_Tapi_anrufeserver.update "
        Dim ret As Boolean = False
        Try
            Dim con As OleDbConnection = dbAdressen.getConnOleDB()
            If IsNothing(con) = False Then
                Using con
                    Dim sqlCmd As String = "UPDATE " & TableName & " SET " &
                            " [AnrufNr] = ?, [KzAngenommen] = ?, [NameAngenommen] = ?, [Bemerkungen] = ?, [KzUebernommen] = ?, [KzNeu] = ? " &
                            " WHERE [ID] = ?"

                    Using cmd As OleDbCommand = New OleDbCommand(sqlCmd, con)
                        ' The same c_left limits as in InsertAccess apply here, so a record that
                        ' is read and written back goes through the same steps on both paths.
                        cmd.Parameters.Add("@AnrufNr", OleDbType.VarChar).Value = c_left(AnrufNr, 50)
                        cmd.Parameters.Add("@KzAngenommen", OleDbType.Boolean).Value = KzAngenommen
                        cmd.Parameters.Add("@NameAngenommen", OleDbType.VarChar).Value = c_left(NameAngenommen, 50)
                        cmd.Parameters.Add("@Bemerkungen", OleDbType.LongVarChar).Value = Bemerkungen
                        cmd.Parameters.Add("@KzUebernommen", OleDbType.Boolean).Value = KzUebernommen
                        cmd.Parameters.Add("@KzNeu", OleDbType.Boolean).Value = KzNeu
                        ' ID must be added last because its placeholder is the last '?' in the
                        ' statement, the one in the WHERE clause.
                        cmd.Parameters.Add("@ID", OleDbType.Integer).Value = ID
                        Try
                            con.Open()
                            cmd.ExecuteScalar()
                            con.Close()
                            ret = True
                        Catch ex As Exception
                            ' Closes the connection on failure only if it is not already closed,
                            ' as in the insert paths.
                            If con.State Then con.Close()
                            msgError(ex)
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex)
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' Named parameters bind by name, so their order is free, but each name must match its @
    ''' placeholder in the SQL.
    ''' </summary>
    Private Function UpdateMySQL() As Boolean
        Dim conBez As String = "Function Tab_Tapi_anrufeserver.update "
        Dim ret As Boolean = False
        Try
            Dim con As MySqlConnection = dbAdressen.getConnMySQL()
            If IsNothing(con) = False Then
                Using con
                    Dim sqlCmd As String = "UPDATE " & TableName & " SET " &
                            " `AnrufNr`=@AnrufNr, `KzAngenommen`=@KzAngenommen, `NameAngenommen`=@NameAngenommen, `Bemerkungen`=@Bemerkungen, `KzUebernommen`=@KzUebernommen, `KzNeu`=@KzNeu " &
                            " WHERE ID = @ID"

                    Using cmd As MySqlCommand = New MySqlCommand(sqlCmd, con)
                        cmd.Parameters.AddWithValue("@AnrufNr", c_left(AnrufNr, 50))
                        cmd.Parameters.AddWithValue("@KzAngenommen", KzAngenommen)
                        cmd.Parameters.AddWithValue("@NameAngenommen", c_left(NameAngenommen, 50))
                        cmd.Parameters.AddWithValue("@Bemerkungen", Bemerkungen)
                        cmd.Parameters.AddWithValue("@KzUebernommen", KzUebernommen)
                        cmd.Parameters.AddWithValue("@KzNeu", KzNeu)
                        ' @ID selects the row to change. If ID is still 0 because no read or
                        ' insert happened, the update changes only a row with key 0, if one
                        ' exists.
                        cmd.Parameters.AddWithValue("@ID", ID)
                        Try
                            con.Open()
                            cmd.ExecuteScalar()
                            con.Close()
                            ret = True
                        Catch ex As Exception
                            ' Same close-on-failure rule as in the other writers before the error
                            ' goes to msgError.
                            If con.State Then con.Close()
                            msgError(ex)
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex)
        End Try
        Return ret
    End Function


End Class
