Imports System.Collections.ObjectModel
Imports System.IO
Imports System.Reflection
Imports Microsoft.VisualBasic.ApplicationServices
Imports MySql.Data.MySqlClient
Imports LanmeDex

''' <summary>
''' Starts the call bar as its users do, on a copy of the sample base folder and the sample rows in
''' MariaDB, and speaks to it through the command table.
''' </summary>
Module TestBase
    ReadOnly SamplePath As String = Path.Combine(Path.GetDirectoryName(GetType(TestBase).Assembly.Location), "sample") & "/"

    ''' <summary>
    ''' A new base folder (Handwerk/hw2000.ini and Temp/) with the sample rows loaded afresh; with
    ''' bAccess the databases are the Access files of the Handwerk folder.
    ''' </summary>
    Function NewBase(Optional ByVal bAccess As Boolean = False) As String
        Dim sBase As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName()) & "/"
        Directory.CreateDirectory(sBase & "Handwerk")
        Directory.CreateDirectory(sBase & "Temp")
        Dim sIni As String = File.ReadAllText(SamplePath & "hw2000.ini")
        If bAccess Then sIni = sIni.Replace("Aktiviert=1", "Aktiviert=0")
        File.WriteAllText(sBase & "Handwerk/hw2000.ini", sIni)
        Dim conn As New MySqlConnection(New IniFile(SamplePath & "hw2000.ini").GetConnStrMySQL("HWINI"))
        Call New MySqlScript(conn, File.ReadAllText(SamplePath & "sample.sql")).Execute()
        Environment.SetEnvironmentVariable("LANMEDEX_TAPI_EVENTS", sBase & "tapi-events.txt")
        Return sBase
    End Function

    ''' <summary>
    ''' Shows a new call bar started with the command line "base|handwerk|instance|debug".
    ''' </summary>
    Function StartBar(ByVal sBase As String, Optional ByVal sRest As String = "|0|") As frmStart
        Dim app = Global.LanmeDex.My.MyProject.Application
        GetType(ConsoleApplicationBase).GetProperty("InternalCommandLine", BindingFlags.NonPublic Or BindingFlags.Instance).
            SetValue(app, New ReadOnlyCollection(Of String)({sBase & "|" & sRest}))
        Dim f As New frmStart
        f.Show()
        Return f
    End Function

    ''' <summary>
    ''' Closes the bar and gives the console back to standard output, in case a test captured it.
    ''' </summary>
    Sub CloseBar(ByVal f As frmStart)
        cTapi.CloseLineByName(cEinst.TAPI_Line)
        f.Close()
        Console.SetOut(New StreamWriter(Console.OpenStandardOutput()) With {.AutoFlush = True})
    End Sub

    ''' <summary>
    ''' Lets the bar's timer and the line's events run until bCond holds, at most iSeconds.
    ''' </summary>
    Function WaitFor(ByVal bCond As Func(Of Boolean), Optional ByVal iSeconds As Integer = 10) As Boolean
        Dim tEnd As Date = Now.AddSeconds(iSeconds)
        Do Until bCond() OrElse Now > tEnd
            Application.DoEvents()
            Threading.Thread.Sleep(50)
        Loop
        Return bCond()
    End Function

    ''' <summary>
    ''' A command of the main program for the bar, as a row in cmdTools.
    ''' </summary>
    Sub SendCommand(ByVal sBase As String, ByVal sCmd As String, Optional ByVal sCmdName As String = "cmd2Tapi.txt")
        Dim c As New Tab_cmdTools(sBase & "Temp/")
        c.cmdName = sCmdName
        c.CmdPar = sCmd
        c.Insert()
    End Sub

    ''' <summary>
    ''' The command row under that name, or "" when there is none.
    ''' </summary>
    Function CommandRow(ByVal sBase As String, ByVal sCmdName As String) As String
        Dim c As New Tab_cmdTools(sBase & "Temp/")
        Return If(c.ReadByFilter("CmdName = '" & sCmdName & "'"), c.CmdPar, "")
    End Function

    Sub Ring(ByVal sBase As String, ByVal sLine As String)
        File.AppendAllText(sBase & "tapi-events.txt", sLine & vbLf)
    End Sub
End Module
