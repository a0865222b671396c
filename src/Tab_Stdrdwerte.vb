' Keeps one row of the default-values table (field name, type, value) in memory and moves it to
' and from either a MySQL or an Access/OleDb database, chosen on every call by dbDaten.IsMySQL.
' Read escapes a field name into a filter, and ReadByFilter passes that filter to the matching
' backend reader, which fills Feld, Typ and Wert from the first row found. Insert and Update write
' the current property values back through the same backend switch. NoMatch is the state the read
' methods share. Errors go to modSonst.msgError and are not rethrown, so callers must check the
' Boolean results.
Option Compare Text

Public Class Tab_Stdrdwerte
    Public Property DBGrp As String = "DATEN"
    Public Property TableName As String = "Stdrdwerte"
    ''' <summary>
    ''' Only the read methods set this. It is True after a read that found no row, could not connect
    ''' or failed, and False after a row was copied into the properties.
    ''' </summary>
    Public Property NoMatch As Boolean = False
    Public Property Feld As String = ""
    Public Property Typ As String = ""
    Public Property Wert As String = ""

    'Konstruktor
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Loads the row for _feld right away. Callers must check NoMatch to learn whether it was
    ''' found, because the constructor cannot return a result.
    ''' </summary>
    Public Sub New(_feld As String)
        Dim sProc As String = "Sub Tab_Stdrdwerte.new " & _feld

        Try
            Feld = _feld
            Read(Feld)

        Catch ex As Exception
            modSonst.msgError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Builds an equality filter on the feld column and returns True when a row was found. For
    ''' example, O'Neil becomes feld = 'O''Neil'.
    ''' </summary>
    Public Function Read(_feld As String) As Boolean
        Dim sProc As String = "Function Tab_Stdrdwerte.Read " & _feld

        Try
            Feld = _feld

            Dim sFeld As String = Replace(Feld, "'", "''")
            ' MySQL also treats a backslash inside a string literal as an escape character, so it
            ' is doubled there. Access needs only the quote doubling.
            If dbDaten.IsMySQL Then sFeld = Replace(sFeld, "\", "\\")
            Dim sFilter As String = "feld = '" & sFeld & "'"
            ReadByFilter(sFilter)

        Catch ex As Exception
            modSonst.msgError(ex)
        End Try
        ' If an exception happens before ReadByFilter runs, NoMatch keeps its value from the
        ' previous read.
        Return Not NoMatch
    End Function

    ''' <summary>
    ''' The filter text is put into the WHERE clause exactly as given. Callers passing their own
    ''' values must escape them the way Read does.
    ''' </summary>
    Public Function ReadByFilter(sFilter As String) As Boolean
        Dim sProc As String = "Function Tab_Stdrdwerte.ReadByFilter " & sFilter

        Try

            If dbDaten.IsMySQL Then
                ReadByFilterMySQL(sFilter)
            Else
                ReadByFilterAccess(sFilter)
            End If

        Catch ex As Exception
            modSonst.msgError(ex)
        End Try
        Return Not NoMatch
    End Function
    Private Function ReadByFilterAccess(sFilter As String) As Boolean
        Dim sProc As String = "Function Tab_Stdrdwerte.ReadByFilterAccess " & sFilter

        Try
            ' Set before connecting, so that an early exit or an exception still leaves the object
            ' reporting no match.
            NoMatch = True

            Using conn = dbDaten.getConnOleDB()
                ' Exit Function returns the default False. Public callers read NoMatch instead,
                ' which is already True at this point.
                If IsNothing(conn) Then Exit Function

                Dim sSql As String = "SELECT * FROM " & TableName

                ' Len of a non-empty filter converts to True. An empty filter selects the whole
                ' table, and the first row returned is used.
                If Len(sFilter) Then
                    ' Every asterisk in the filter is turned into the SQL LIKE wildcard, including
                    ' any asterisk inside a quoted value.
                    sFilter = Replace(sFilter, "*", "%")
                    sSql = sSql & " WHERE " & sFilter
                End If

                Using cmd As New OleDb.OleDbCommand(sSql, conn)
                    Try
                        conn.Open()
                        Dim reader As OleDb.OleDbDataReader = cmd.ExecuteReader
                        ' Only the first matching row is copied, and Exit Do stops the loop. When
                        ' no row matches, Feld, Typ and Wert keep their earlier values.
                        Do While reader.Read
                            Feld = col_Str(reader, "feld", 0)
                            Typ = col_Str(reader, "typ", 0)
                            Wert = col_Str(reader, "Wert", 0)

                            NoMatch = False
                            Exit Do
                        Loop
                        conn.Close()
                    Catch ex As Exception
                        modSonst.msgError(ex)
                    End Try
                End Using
            End Using

        Catch ex As Exception
            modSonst.msgError(ex)
        End Try
        Return Not NoMatch
    End Function
    ''' <summary>
    ''' Does the same as ReadByFilterAccess, but uses the MySQL connection and reader classes.
    ''' </summary>
    Private Function ReadByFilterMySQL(sFilter As String) As Boolean
        Dim sProc As String = "Function Tab_Stdrdwerte.Read " & _Feld

        Try
            NoMatch = True

            Using conn = dbDaten.getConnMySQL()
                If IsNothing(conn) Then Exit Function

                Dim sSql As String = "SELECT * FROM " & TableName

                If Len(sFilter) Then
                    sFilter = Replace(sFilter, "*", "%")
                    sSql = sSql & " WHERE " & sFilter
                End If

                Using cmd As New MySql.Data.MySqlClient.MySqlCommand(sSql, conn)
                    Try
                        conn.Open()
                        Dim reader As MySql.Data.MySqlClient.MySqlDataReader = cmd.ExecuteReader
                        Do While reader.Read
                            Feld = col_Str(reader, "feld", 0)
                            Typ = col_Str(reader, "typ", 0)
                            Wert = col_Str(reader, "Wert", 0)

                            NoMatch = False
                            Exit Do
                        Loop
                        conn.Close()
                    Catch ex As Exception
                        modSonst.msgError(ex)
                    End Try
                End Using
            End Using

        Catch ex As Exception
            modSonst.msgError(ex)
        End Try
        Return Not NoMatch
    End Function

    ''' <summary>
    ''' Returns False when the backend insert failed or no connection was available. It does not
    ''' first check whether a row with this Feld already exists.
    ''' </summary>
    Public Function Insert() As Boolean
        Dim sProc As String = "Function Tab_Stdrdwerte.insert "
        Dim ret As Boolean = False

        Try


            If dbDaten.IsMySQL Then
                ret = InsertMySQL()
            Else
                ret = InsertAccess()
            End If


        Catch ex As Exception
            modSonst.msgError(ex)
        End Try
        Return ret
    End Function
    Private Function InsertAccess() As Boolean
        Dim sProc As String = "Function Tab_Stdrdwerte.insertAccess "
        Dim ret As Boolean = False

        Try
            Using conn = dbDaten.getConnOleDB()
                If IsNothing(conn) Then Exit Function

                Dim sSql As String = "INSERT INTO " & TableName & " ([feld], [typ], [Wert]) VALUES (?, ?, ?)"

                Using cmd As New OleDb.OleDbCommand(sSql, conn)
                    ' Parameters are added in the same order as the three ? placeholders, because
                    ' OleDb matches them by position, not by name.
                    ' The limits 50, 50 and 250 are used in Insert and Update for both databases
                    ' and must stay the same in all four places.
                    cmd.Parameters.Add("@feld", OleDb.OleDbType.VarChar).Value = c_left(Feld, 50)
                    cmd.Parameters.Add("@typ", OleDb.OleDbType.VarChar).Value = c_left(Typ, 50)
                    cmd.Parameters.Add("@Wert", OleDb.OleDbType.VarChar).Value = c_left(Wert, 250)

                    Try
                        conn.Open()
                        ' ExecuteScalar runs the INSERT. Its return value is ignored, so success
                        ' means only that no exception was thrown.
                        cmd.ExecuteScalar()

                        conn.Close()
                        ret = True
                    Catch exSQL As Exception
                        ' The connection is closed here as well as by the Using block, so a failed
                        ' command does not leave it open before the error is shown.
                        If conn.State <> ConnectionState.Closed Then conn.Close()
                        modSonst.msgError(exSQL)
                    End Try
                End Using
            End Using


        Catch ex As Exception
            modSonst.msgError(ex)
        End Try
        Return ret
    End Function
    Private Function InsertMySQL() As Boolean
        Dim sProc As String = "Function Tab_Stdrdwerte.insertMySQL "
        Dim ret As Boolean = False

        Try
            Using conn = dbDaten.getConnMySQL()
                If IsNothing(conn) Then Exit Function

                ' MySQL takes named parameters, so the order of the AddWithValue calls does not
                ' matter here, unlike the OleDb version.
                Dim sSql As String = "INSERT INTO " & TableName & " (`feld`, `typ`, `Wert`) VALUES (@feld, @typ, @Wert)"

                Using cmd As New MySql.Data.MySqlClient.MySqlCommand(sSql, conn)
                    cmd.Parameters.AddWithValue("@feld", c_left(Feld, 50))
                    cmd.Parameters.AddWithValue("@typ", c_left(Typ, 50))
                    cmd.Parameters.AddWithValue("@Wert", c_left(Wert, 250))

                    Try
                        conn.Open()
                        cmd.ExecuteScalar()

                        conn.Close()
                        ret = True
                    Catch exSQL As Exception
                        If conn.State <> ConnectionState.Closed Then conn.Close()
                        modSonst.msgError(exSQL)
                    End Try
                End Using
            End Using


        Catch ex As Exception
            modSonst.msgError(ex)
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' Finds the row by Feld and overwrites only Typ and Wert, so this method cannot rename a
    ''' field. If no row matches, nothing changes and the result is still True.
    ''' </summary>
    Public Function Update() As Boolean
        Dim sProc As String = "Function Tab_Stdrdwerte.update "
        Dim ret As Boolean = False

        Try

            If dbDaten.IsMySQL Then
                ret = UpdateMySQL()
            Else
                ret = UpdateAccess()
            End If

        Catch ex As Exception
            modSonst.msgError(ex)
        End Try
        Return ret
    End Function
    Public Function UpdateAccess() As Boolean
        Dim sProc As String = "Function Tab_Stdrdwerte.update "
        Dim ret As Boolean = False

        Try
            Using conn = dbDaten.getConnOleDB()
                If IsNothing(conn) Then Exit Function

                ' The placeholders are in the order typ, Wert, feld. Feld is in the WHERE clause,
                ' so it has to be added as the third parameter below.
                Dim sSql As String = "UPDATE " & TableName & " SET  [typ] = ?, [Wert] = ?  WHERE [feld] = ?"

                Using cmd As New OleDb.OleDbCommand(sSql, conn)
                    cmd.Parameters.Add("@typ", OleDb.OleDbType.VarChar).Value = c_left(Typ, 50)
                    cmd.Parameters.Add("@Wert", OleDb.OleDbType.VarChar).Value = c_left(Wert, 250)

                    ' Feld is cut to 50 characters, the same as in Insert. A name longer than that
                    ' still finds the row that Insert stored in shortened form.
                    cmd.Parameters.Add("@feld", OleDb.OleDbType.VarChar).Value = c_left(Feld, 50)

                    Try
                        conn.Open()
                        ' The number of affected rows is not checked, so True means only that the
                        ' statement ran without error.
                        cmd.ExecuteScalar()

                        conn.Close()
                        ret = True
                    Catch exSQL As Exception
                        If conn.State <> ConnectionState.Closed Then conn.Close()
                        modSonst.msgError(exSQL)
                    End Try
                End Using
            End Using


        Catch ex As Exception
            modSonst.msgError(ex)
        End Try
        Return ret
    End Function
    ''' <summary>
    ''' Same update as UpdateAccess, but the parameters are bound by name for the MySQL provider.
    ''' </summary>
    Private Function UpdateMySQL() As Boolean
        Dim sProc As String = "Function Tab_Stdrdwerte.update "
        Dim ret As Boolean = False

        Try
            Using conn = dbDaten.getConnMySQL()
                If IsNothing(conn) Then Exit Function

                ' The feld column in the WHERE clause has no backticks, while the SET columns do.
                ' Both forms refer to the same columns in MySQL.
                Dim sSql As String = "UPDATE " & TableName & " SET  `typ`=@typ, `Wert`=@Wert" &
                                     "  WHERE feld = @feld"

                Using cmd As New MySql.Data.MySqlClient.MySqlCommand(sSql, conn)
                    cmd.Parameters.AddWithValue("@typ", c_left(Typ, 50))
                    cmd.Parameters.AddWithValue("@Wert", c_left(Wert, 250))
                    cmd.Parameters.AddWithValue("@feld", c_left(Feld, 50))

                    Try
                        conn.Open()
                        cmd.ExecuteScalar()

                        conn.Close()
                        ret = True
                    Catch exSQL As Exception
                        If conn.State <> ConnectionState.Closed Then conn.Close()
                        modSonst.msgError(exSQL)
                    End Try
                End Using
            End Using


        Catch ex As Exception
            modSonst.msgError(ex)
        End Try
        Return ret
    End Function

End Class
