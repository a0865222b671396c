' Maps rows of the cmdTools table in an Access database file in the application folder onto this
' object's public properties, so one instance acts as a buffer for a single record. ReadByFilter
' copies the first matching row into the properties. Insert and Update write the current property
' values back, and Update finds its rows by Toolname plus cmdName. Delete removes rows by filter.
' Each method opens and closes its own connection, and database errors are absorbed and show up
' only as a False result.
Option Compare Text

Imports System.Data.OleDb

Public Class Tab_cmdTools
    Public Property TableName As String = "cmdTools"
    Public Property NoMatch As Boolean
    Public Property ID As Integer
    Public Property cmdName As String
    Public Property Toolname As String
    Public Property CmdPar As String
    Public Property Erledigt As Boolean
    Public Property AppPath As String
    Public Property ConnStr As String

    ''' <summary>
    ''' AppPath is joined to the file name with no separator added, so sAppPath must end in a
    ''' backslash: "C:\App\" gives Data Source=C:\App\cmdTools.MDB. Toolname starts as "TAPI", so an
    ''' Insert or Update without setting it uses that tool name.
    ''' </summary>
    Public Sub New(sAppPath As String)
        NoMatch = False
        ID = 0
        cmdName = ""
        Toolname = "TAPI"
        CmdPar = ""
        Erledigt = False
        AppPath = ""
        ConnStr = ""
        AppPath = sAppPath
        ConnStr = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & AppPath & "cmdTools.MDB"
    End Sub
    ''' <summary>
    ''' sFilter is raw SQL condition text and sOrderBy raw ORDER BY text. Returns True only when a
    ''' row was loaded; on no match or any exception, NoMatch stays True and the properties keep
    ''' their previous values.
    ''' </summary>
    Public Function ReadByFilter(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim sFuncName As String = "Function Tab_INI.ReadByFilterAccess " & sFilter
        Try
            NoMatch = True
            Dim con As New OleDbConnection(ConnStr)

            If IsNothing(con) = False Then
                Using (con)

                    Dim sql As String = "SELECT * FROM " & TableName
                    If Len(sFilter) > 0 Then
                        ' The OLE DB provider uses the ANSI wildcard, so "CmdName Like 'Dial*'"
                        ' becomes "CmdName Like 'Dial%'"; every asterisk in the text is replaced,
                        ' including ones inside literal values.
                        sFilter = Replace(sFilter, "*", "%")
                        sql &= " WHERE " & sFilter
                    End If
                    If Len(sOrderBy) > 0 Then
                        sql &= " ORDER BY " & sOrderBy
                    End If
                    Using cmd = New OleDbCommand(sql, con)
                        Try
                            con.Open()
                            Dim reader = cmd.ExecuteReader()
                            While reader.Read()
                                ID = col_int(reader, "ID")
                                Toolname = col_Str(reader, "Toolname", 0)
                                cmdName = col_Str(reader, "CmdName", 0)
                                CmdPar = col_Str(reader, "CmdPar", 0)
                                Erledigt = col_bool(reader, "Erledigt")
                                NoMatch = False
                                ' Only the first row is loaded, so when several rows match,
                                ' sOrderBy decides which one fills the properties.
                                Exit While
                            End While
                            con.Close()
                        Catch ex As Exception

                        End Try
                    End Using
                End Using

            End If
        Catch ex As Exception

        End Try
        Return Not NoMatch
    End Function
    ''' <summary>
    ''' Returns True when at least one row was removed; an empty filter leaves off the WHERE clause
    ''' and targets every row in the table.
    ''' </summary>
    Public Function Delete(sFilter As String) As Boolean
        Dim sFuncName As String = "Function Tab_INI.ReadByFilterAccess " & sFilter
        Try
            NoMatch = True
            Dim con As New OleDbConnection(ConnStr)

            If IsNothing(con) = False Then
                Using (con)

                    Dim sql As String = "Delete * FROM " & TableName
                    If Len(sFilter) > 0 Then
                        sFilter = Replace(sFilter, "*", "%")
                        sql &= " WHERE " & sFilter
                    End If
                    Using cmd = New OleDbCommand(sql, con)
                        Try
                            con.Open()
                            ' ExecuteNonQuery returns the number of deleted rows, so zero sets
                            ' NoMatch and makes the result False.
                            NoMatch = (cmd.ExecuteNonQuery() = 0)
                            con.Close()
                        Catch ex As Exception

                        End Try
                    End Using
                End Using

            End If
        Catch ex As Exception

        End Try
        Return Not NoMatch
    End Function
    ''' <summary>
    ''' Writes Toolname, cmdName, CmdPar and Erledigt as a new row; ID is not sent. Returns True
    ''' whenever the statement runs without an exception.
    ''' </summary>
    Public Function Insert() As Boolean
        Dim sFuncName As String = "Function Tab_INI.InsertAccess "
        Dim erg As Boolean = False
        Try

            Dim con As New OleDbConnection(ConnStr)
            If IsNothing(con) = False Then
                Using (con)
                    ' The ? placeholders are bound by position, not by the @ names, so the
                    ' Parameters.Add calls below must follow this column order.
                    Dim sql As String = "INSERT INTO " & TableName & " ([Toolname], [CmdName], [CmdPar], [Erledigt]) VALUES (?, ?, ?, ?)"
                    Using cmd = New OleDbCommand(sql, con)
                        With cmd
                            .Parameters.Add("@Toolname", OleDbType.VarChar).Value = Toolname
                            .Parameters.Add("@CmdName", OleDbType.VarChar).Value = cmdName
                            .Parameters.Add("@CmdPar", OleDbType.VarChar).Value = CmdPar
                            .Parameters.Add("@Erledigt", OleDbType.Boolean).Value = Erledigt
                            Try
                                con.Open()
                                .ExecuteScalar()
                                con.Close()
                                erg = True
                            Catch ex As Exception
                                ' Closes the connection after a failure between Open and Close so
                                ' the Using block does not inherit an open connection.
                                If con.State <> ConnectionState.Closed Then con.Close()
                            End Try
                        End With
                    End Using
                End Using

            End If
        Catch ex As Exception

        End Try
        Return erg
    End Function
    ''' <summary>
    ''' Changes only CmdPar and Erledigt on rows whose Toolname and CmdName equal the current
    ''' properties. The affected-row count is not checked, so True also comes back when no row
    ''' matched.
    ''' </summary>
    Public Function Update() As Boolean
        Dim sFuncName As String = "Function Tab_INI.Update "
        Dim erg As Boolean = False
        Try
            Dim con As New OleDbConnection(ConnStr)
            If IsNothing(con) = False Then
                Using (con)
                    ' The SET values come before the WHERE values, and parameters bind by
                    ' position, so the Add order below must stay CmdPar, Erledigt, Toolname,
                    ' CmdName.
                    Dim sql As String = "UPDATE " & TableName & " SET  [CmdPar] = ?, [Erledigt] = ?" _
                                      & "  WHERE Toolname = ? and CmdName = ?"
                    Using cmd = New OleDbCommand(sql, con)
                        With cmd
                            .Parameters.Add("@CmdPar", OleDbType.VarChar).Value = CmdPar
                            .Parameters.Add("@Erledigt", OleDbType.Boolean).Value = Erledigt
                            ' If() replaces Nothing with an empty string so the key parameters
                            ' always carry a value.
                            .Parameters.Add("@Toolname", OleDbType.VarChar).Value = If(Toolname, "")
                            .Parameters.Add("@CmdName", OleDbType.VarChar).Value = If(cmdName, "")
                            Try
                                con.Open()
                                .ExecuteScalar()
                                con.Close()
                                erg = True
                            Catch ex As Exception
                                If con.State <> ConnectionState.Closed Then con.Close()
                            End Try
                        End With
                    End Using
                End Using

            End If
        Catch ex As Exception
        End Try
        Return erg
    End Function

End Class
