' Reads, inserts and updates single rows of a key-value settings table keyed by group and
' variable, against either an Access database over OleDb or MySQL, chosen on each call by
' dbHWINI.IsMySQL. The public Read, ReadByFilter, Insert and Update methods each branch to a
' provider-specific variant that gets its own connection, runs one statement and closes it. All of
' them share state through the Grp, Var and Wert properties: reads fill them from the first
' matching row, while writes send their current values. NoMatch holds the outcome of the last
' read, and errors are reported through msgError instead of being thrown.
Option Compare Text
Imports LanmeDex.modDB
Imports System.Data.OleDb
Imports MySql.Data.MySqlClient
Public Class Tab_INI

    Public Property DBGrp As String = "HWINI"
    ''' <summary>
    ''' Table name concatenated unquoted into every SQL statement below, for both providers.
    ''' </summary>
    Public Property TableName As String = "INI"

    ''' <summary>
    ''' Set True at the start of each read and cleared only when a row is fetched, so it stays True
    ''' after a failed connection or query.
    ''' </summary>
    Public Property NoMatch As Boolean = False
    Public Property Grp As String = ""
    Public Property Var As String = ""
    ''' <summary>
    ''' Value column; reads overwrite it only when a row is found, so after a miss it still holds
    ''' its earlier value.
    ''' </summary>
    Public Property Wert As String = ""

    ' *************************************************************
    ' ********************** New / Read ***************************
    ' *************************************************************
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Loads the row at once; the outcome is left in NoMatch, since a constructor can't return the
    ''' Boolean from Read.
    ''' </summary>
    Public Sub New(_Grp As String, _Var As String)
        Dim sSub As String = "Sub Tab_INI.new " & _Var
        Try
            Grp = _Grp
            Var = _Var
            Read(Grp, Var)
        Catch ex As Exception
            msgError(ex)
        End Try
    End Sub

    Public Function Read(_Grp As String, _Var As String) As Boolean
        Dim sSub As String = "Function Tab_INI.Read " & _Var
        Try
            Grp = _Grp
            Var = _Var
            ' Builds an equality filter with quoted literals, e.g. Read("Main", "Path") gives Grp
            ' = 'Main' and Var = 'Path'; ReadByFilter later turns any * inside these values into
            ' %.
            Dim sFilter As String = "Grp = '" & SqlText(Grp) & "' and Var = '" & SqlText(Var) &
                 "'"
            ReadByFilter(sFilter)
        Catch ex As Exception
            msgError(ex)
        End Try
        Return Not NoMatch
    End Function

    ''' <summary>
    ''' Escapes a value for a single-quoted SQL literal: a quote is doubled, so O'Neil becomes
    ''' O''Neil; on MySQL, where backslash is an escape character in string literals by default,
    ''' each backslash is doubled as well.
    ''' </summary>
    Private Function SqlText(s As String) As String
        s = Replace(s, "'", "''")
        If dbHWINI.IsMySQL Then s = Replace(s, "\", "\\")
        Return s
    End Function

    ''' <summary>
    ''' Accepts any WHERE clause body and places it into the SQL as is, without escaping, so callers
    ''' must quote values themselves as Read does with SqlText.
    ''' </summary>
    Public Function ReadByFilter(sFilter As String) As Boolean
        Dim sSub As String = "Function Tab_INI.ReadByFilter " & sFilter
        Try
            If dbHWINI.IsMySQL Then
                ReadByFilterMySQL(sFilter)
            Else
                ReadByFilterAccess(sFilter)
            End If

        Catch ex As Exception
            msgError(ex)
        End Try
        Return Not NoMatch
    End Function
    Private Function ReadByFilterAccess(sFilter As String) As Boolean
        Dim sSub As String = "Function Tab_INI.ReadByFilterAccess " & sFilter
        Try
            ' Reset first so any early exit below, including a missing connection, reports no
            ' match.
            NoMatch = True
            Dim conn As OleDbConnection = dbHWINI.getConnOleDB()
            If IsNothing(conn) Then Exit Try
            Using conn
                Dim sSQL As String = "SELECT * FROM " & TableName
                ' Len returns an Integer, which converts to True when nonzero; an empty filter
                ' selects the whole table and the first row returned is taken.
                If Len(sFilter) Then
                    ' Every asterisk turns into a percent sign, including inside quoted values, so
                    ' a filter written with * works as a LIKE pattern on both providers.
                    sFilter = Replace(sFilter, "*", "%") ' * => %, daher Kompatibilität zu MySQL
                    sSQL &= " WHERE " & sFilter
                End If
                Using cmd As New OleDbCommand(sSQL, conn)
                    Try
                        conn.Open()
                        Dim reader As OleDbDataReader = cmd.ExecuteReader()
                        ' Only the first row is used; with several matches, which one wins depends
                        ' on the order the database returns them in, as there is no ORDER BY.
                        While reader.Read()
                            Grp = col_Str(reader, "Grp", 0)
                            Var = col_Str(reader, "Var", 0)
                            Wert = col_Str(reader, "Wert", 0)
                            NoMatch = False
                            Exit While
                        End While
                        conn.Close()
                    Catch ex As Exception
                        msgError(ex)
                    End Try
                End Using
            End Using
        Catch ex As Exception
            msgError(ex)
        End Try
        Return Not NoMatch
    End Function
    ''' <summary>
    ''' Same flow as the Access variant with the MySQL client types; the rules about NoMatch, the
    ''' empty filter, the * replacement and the first row hold here too.
    ''' </summary>
    Private Function ReadByFilterMySQL(sFilter As String) As Boolean
        Dim sSub As String = "Function Tab_INI.Read " & _Var
        Try
            NoMatch = True
            Dim conn As MySql.Data.MySqlClient.MySqlConnection = dbHWINI.getConnMySQL()
            If IsNothing(conn) Then Exit Try
            Using conn
                Dim sSQL As String = "SELECT * FROM " & TableName
                If Len(sFilter) Then
                    sFilter = Replace(sFilter, "*", "%") ' * => %

                    sSQL &= " WHERE " & sFilter
                End If
                Using cmd As New MySqlCommand(sSQL, conn)
                    Try
                        conn.Open()
                        Dim reader As MySqlDataReader = cmd.ExecuteReader()
                        While reader.Read()
                            Grp = col_Str(reader, "Grp", 0)
                            Var = col_Str(reader, "Var", 0)
                            Wert = col_Str(reader, "Wert", 0)
                            NoMatch = False
                            Exit While
                        End While
                        conn.Close()
                    Catch ex As Exception
                        msgError(ex)
                    End Try
                End Using
            End Using
        Catch ex As Exception
            msgError(ex)
        End Try
        Return Not NoMatch
    End Function

    ' *************************************************************
    ' ********************** Insert *******************************
    ' *************************************************************
    Public Function Insert() As Boolean
        ' Adds a new row from the current Grp, Var and Wert; nothing checks for an existing row
        ' with the same keys, so callers decide between Insert and Update, for example from the
        ' result of Read.
        Dim sSub As String = "Function Tab_INI.insert "
        Dim bOK As Boolean = False
        Try
            If dbHWINI.IsMySQL Then
                bOK = InsertMySQL()

            Else
                bOK = InsertAccess()
            End If
  
        Catch ex As Exception
            msgError(ex)
        End Try
        Return bOK
    End Function
    Private Function InsertAccess() As Boolean
        Dim sSub As String = "Function Tab_INI.insertAccess "
        Dim bOK As Boolean = False
        Try
            Dim conn As OleDbConnection = dbHWINI.getConnOleDB()
            If IsNothing(conn) Then Exit Try
            Using conn
                ' OleDb parameters are positional: the ? markers are bound in the order the
                ' parameters are added, and the @ names are not used for matching.
                Dim sSQL As String = "INSERT INTO " & TableName & " ([Grp], [Var], [Wert]) VALUES (?, ?, ?)"
                Using cmd As New OleDbCommand(sSQL, conn)
                    ' Grp and Var go through c_left with 20 and 50, the same limits used by both
                    ' Update variants, so a later update matches the keys that were inserted.
                    cmd.Parameters.Add("@Grp", OleDbType.VarChar).Value = c_left(Grp, 20)
                    cmd.Parameters.Add("@Var", OleDbType.VarChar).Value = c_left(Var, 50)
                    cmd.Parameters.Add("@Wert", OleDbType.LongVarChar).Value = Wert
                    Try
                        conn.Open()
                        ' The return value is ignored; success means only that no exception was
                        ' thrown.
                        cmd.ExecuteScalar()
                        conn.Close()
                        bOK = True
                    Catch ex As Exception
                        ' ConnectionState.Closed is 0, so any other state converts to True and the
                        ' connection is closed before the error is reported.
                        If conn.State Then conn.Close()
                        msgError(ex)
                    End Try
                End Using
            End Using
        Catch ex As Exception
            msgError(ex)
        End Try
        Return bOK
    End Function
    Private Function InsertMySQL() As Boolean
        Dim sSub As String = "Function Tab_INI.InsertMySQL "
        Dim bOK As Boolean = False
        Try
            Dim conn As MySql.Data.MySqlClient.MySqlConnection = dbHWINI.getConnMySQL()
            If IsNothing(conn) Then Exit Try
            Using conn
                ' MySQL binds by parameter name, so the order of the AddWithValue calls doesn't
                ' matter here, unlike in the OleDb variants.
                Dim sSQL As String = "INSERT INTO " & TableName & " (`Grp`, `Var`, `Wert`) VALUES (@Grp, @Var, @Wert)"
                Using cmd As New MySqlCommand(sSQL, conn)
                    cmd.Parameters.AddWithValue("@Grp", c_left(Grp, 20))
                    cmd.Parameters.AddWithValue("@Var", c_left(Var, 50))
                    cmd.Parameters.AddWithValue("@Wert", Wert)
                    Try
                        conn.Open()
                        cmd.ExecuteScalar()
                        conn.Close()
                        bOK = True
                    Catch ex As Exception
                        If conn.State Then conn.Close()
                        msgError(ex)
                    End Try
                End Using
            End Using
        Catch ex As Exception
            msgError(ex)
        End Try
        Return bOK
    End Function

    ' *************************************************************
    ' ********************** Update *******************************
    ' *************************************************************
    Public Function Update() As Boolean
        Dim sSub As String = "Function Tab_INI.update "
        Dim bOK As Boolean = False
        Try
            ' Changes only Wert of the row matching the current Grp and Var; the keys themselves
            ' can't be changed this way.
            If dbHWINI.IsMySQL Then
                bOK = UpdateMySQL()

            Else
                bOK = UpdateAccess()
            End If

        Catch ex As Exception
            msgError(ex)
        End Try
        Return bOK
    End Function

    Public Function UpdateAccess() As Boolean
        Dim sSub As String = "Function Tab_INI.update "
        Dim bOK As Boolean = False
        Try
            Dim conn As OleDbConnection = dbHWINI.getConnOleDB()
            If IsNothing(conn) Then Exit Try
            Using conn
                Dim sSQL As String = "UPDATE " & TableName &
                     " SET  [Wert] = ?  WHERE [Grp] = ? and [Var] = ?"
                Using cmd As New OleDbCommand(sSQL, conn)
                    ' Added in statement order, Wert then Grp then Var, because OleDb binds ?
                    ' markers by position; reordering these lines would compare the wrong values
                    ' and write a key into Wert.
                    cmd.Parameters.Add("@Wert", OleDbType.LongVarChar).Value = Wert
                    cmd.Parameters.Add("@Grp", OleDbType.VarChar).Value = c_left(Grp, 20)
                    cmd.Parameters.Add("@Var", OleDbType.VarChar).Value = c_left(Var, 50)
                    Try
                        conn.Open()
                        ' The affected row count isn't read, so True is returned even when no row
                        ' matched Grp and Var.
                        cmd.ExecuteScalar()
                        conn.Close()
                        bOK = True
                    Catch ex As Exception
                        If conn.State Then conn.Close()
                        msgError(ex)
                    End Try
                End Using
            End Using
        Catch ex As Exception
            msgError(ex)
        End Try
        Return bOK
    End Function

    Private Function UpdateMySQL() As Boolean
        Dim sSub As String = "Function Tab_INI.update "
        Dim bOK As Boolean = False
        Try
            Dim conn As MySql.Data.MySqlClient.MySqlConnection = dbHWINI.getConnMySQL()
            If IsNothing(conn) Then Exit Try
            Using conn
                Dim sSQL As String = "UPDATE " & TableName &
                     " SET  `Wert`=@Wert  WHERE Grp = @Grp and Var = @Var"
                Using cmd As New MySqlCommand(sSQL, conn)
                    ' Named parameters, with the same keys and c_left limits as InsertMySQL; as
                    ' with the Access variant, True doesn't mean a row was changed.
                    cmd.Parameters.AddWithValue("@Wert", Wert)
                    cmd.Parameters.AddWithValue("@Grp", c_left(Grp, 20))
                    cmd.Parameters.AddWithValue("@Var", c_left(Var, 50))
                    Try
                        conn.Open()
                        cmd.ExecuteScalar()
                        conn.Close()
                        bOK = True
                    Catch ex As Exception
                        If conn.State Then conn.Close()
                        msgError(ex)
                    End Try
                End Using
            End Using
        Catch ex As Exception
            msgError(ex)
        End Try
        Return bOK
    End Function


End Class
