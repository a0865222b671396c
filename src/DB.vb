Option Compare Text
Imports System.Data.OleDb
Imports MySql.Data.MySqlClient

''' <summary>
''' One of the Handwerk databases, HWINI, Adressen or Daten: on the MySQL server when hw2000.ini
''' says so, else the Access file hwini.mdb, adressen.mdb or daten.mdb. Each call gives a new,
''' unopened connection that the caller opens and disposes.
''' </summary>
Public Class DB
    Private ReadOnly sName As String

    Public Sub New(ByVal sDB As String)
        sName = sDB
    End Sub

    Public ReadOnly Property IsMySQL As Boolean
        Get
            Return cIniFile.SQLServerAktiviert
        End Get
    End Property

    Public Function getConnMySQL() As MySqlConnection
        Return New MySqlConnection(cIniFile.GetConnStrMySQL(sName))
    End Function

    ''' <summary>
    ''' adressen.mdb lies in PathAdressenMDB, the others in the Handwerk folder.
    ''' </summary>
    Public Function getConnOleDB() As OleDbConnection
        Dim sFile As String = cEinst.PathHandwerk & LCase(sName) & ".mdb"
        If sName = "Adressen" Then sFile = cIniFile.PathAdressenMDB & "adressen.mdb"
        Return New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & sFile)
    End Function
End Class
