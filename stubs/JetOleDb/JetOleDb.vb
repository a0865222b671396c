' Stand-in for System.Data.OleDb with the Microsoft Jet provider, which can't be had here: Mono's
' System.Data.OleDb is not implemented. Compiled in only where the build is not on Windows; these
' classes in the root namespace take the place of System.Data.OleDb's (and the project's alias
' OleDb = LanmeDex that of the qualified OleDb.OleDbCommand). It hands on to SQLite through
' Mono.Data.Sqlite: each .mdb named in "Data Source=" is one SQLite file, and a new file gets the
' tables of its section ("USE <file name>;") in schema.sql or cmdTools.sql.
Option Compare Text
Imports System.IO
Imports Mono.Data.Sqlite

Public Enum OleDbType
    [Integer] = 3
    [Date] = 7
    [Boolean] = 11
    VarChar = 200
    LongVarChar = 201
End Enum

Public Class OleDbConnection
    Implements IDisposable
    Friend ReadOnly Sqlite As SqliteConnection
    Private ReadOnly sFile As String

    ''' <summary>
    ''' The file is the Data Source of the Jet connection string; paths written with backslashes
    ''' work.
    ''' </summary>
    Public Sub New(ByVal sConnStr As String)
        sFile = Replace(Split(Mid(sConnStr, InStr(sConnStr, "Data Source=") + 12), ";")(0), "\", "/")
        Sqlite = New SqliteConnection("Data Source=" & sFile)
    End Sub

    Public ReadOnly Property State As ConnectionState
        Get
            Return Sqlite.State
        End Get
    End Property

    Public Sub Open()
        Dim bNew As Boolean = Not File.Exists(sFile)
        Sqlite.Open()
        If bNew Then CreateTables()
    End Sub

    Public Sub Close()
        Sqlite.Close()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Sqlite.Dispose()
    End Sub

    ''' <summary>
    ''' Runs the CREATE statements of the section for this file, without MySQL's AUTO_INCREMENT
    ''' (an INTEGER PRIMARY KEY counts up by itself in SQLite).
    ''' </summary>
    Private Sub CreateTables()
        Dim sDB As String = ""
        For Each sScript As String In {"schema.sql", "cmdTools.sql"}
            Dim sText As String = File.ReadAllText(Path.Combine(ApplicationPath(), sScript))
            For Each sStmt As String In Split(Text.RegularExpressions.Regex.Replace(sText, "--.*", ""), ";")
                sStmt = sStmt.Trim()
                If sStmt.StartsWith("USE ", StringComparison.OrdinalIgnoreCase) Then sDB = Mid(sStmt, 5)
                If sStmt.StartsWith("CREATE TABLE", StringComparison.OrdinalIgnoreCase) And sDB = Path.GetFileNameWithoutExtension(sFile) Then
                    Using cmd As New SqliteCommand(Replace(sStmt, "AUTO_INCREMENT", ""), Sqlite)
                        cmd.ExecuteNonQuery()
                    End Using
                End If
            Next
        Next
    End Sub
End Class

''' <summary>
''' Parameters are bound by position to the "?" marks, as in Jet; their names are not used.
''' </summary>
Public Class OleDbParameterCollection
    Private ReadOnly oCmd As SqliteCommand

    Friend Sub New(ByVal _Cmd As SqliteCommand)
        oCmd = _Cmd
    End Sub

    Public Function Add(ByVal sName As String, ByVal iType As OleDbType) As SqliteParameter
        Dim p As New SqliteParameter()
        oCmd.Parameters.Add(p)
        Return p
    End Function
End Class

Public Class OleDbCommand
    Implements IDisposable
    Private ReadOnly oCmd As SqliteCommand
    Public ReadOnly Property Parameters As OleDbParameterCollection

    ''' <summary>
    ''' Jet's "Delete * FROM" becomes SQLite's "DELETE FROM", and @@IDENTITY last_insert_rowid().
    ''' </summary>
    Public Sub New(ByVal sSQL As String, ByVal conn As OleDbConnection)
        oCmd = New SqliteCommand(Replace(Replace(sSQL, "Delete * FROM", "DELETE FROM"), "@@IDENTITY", "last_insert_rowid()"), conn.Sqlite)
        Parameters = New OleDbParameterCollection(oCmd)
    End Sub

    ''' <summary>
    ''' The rows are read at once, so the reader holds no lock on the file.
    ''' </summary>
    Public Function ExecuteReader() As OleDbDataReader
        Dim lRows As New List(Of Dictionary(Of String, Object))
        Using r As SqliteDataReader = oCmd.ExecuteReader()
            Do While r.Read()
                Dim row As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
                For i As Integer = 0 To r.FieldCount - 1
                    row(r.GetName(i)) = r.GetValue(i)
                Next
                lRows.Add(row)
            Loop
        End Using
        Return New OleDbDataReader(lRows)
    End Function

    Public Function ExecuteScalar() As Object
        Return oCmd.ExecuteScalar()
    End Function

    Public Function ExecuteNonQuery() As Integer
        Return oCmd.ExecuteNonQuery()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        oCmd.Dispose()
    End Sub
End Class

Public Class OleDbDataReader
    Private ReadOnly lRows As List(Of Dictionary(Of String, Object))
    Private iRow As Integer = -1

    Friend Sub New(ByVal _Rows As List(Of Dictionary(Of String, Object)))
        lRows = _Rows
    End Sub

    Public Function Read() As Boolean
        iRow += 1
        Return iRow < lRows.Count
    End Function

    Default Public ReadOnly Property Item(ByVal sColumn As String) As Object
        Get
            Return lRows(iRow)(sColumn)
        End Get
    End Property
End Class

Public Class OleDbDataAdapter
    Private ReadOnly sSQL As String
    Private ReadOnly conn As OleDbConnection

    Public Sub New(ByVal _SQL As String, ByVal _conn As OleDbConnection)
        sSQL = _SQL
        conn = _conn
    End Sub

    Public Function Fill(ByVal ds As DataSet, ByVal sTable As String) As Integer
        Using da As New SqliteDataAdapter(sSQL, conn.Sqlite)
            Return da.Fill(ds, sTable)
        End Using
    End Function
End Class
