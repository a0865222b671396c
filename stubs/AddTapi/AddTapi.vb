' Stand-in for Traysoft.AddTapi, the commercial TAPI component that the class Tapi uses on Windows:
' no registry serves it, and the telephone line is a device that isn't here. Compiled in only where
' the build is not on Windows. It offers the lines named in the environment variable
' LANMEDEX_TAPI_LINES (separated by ";", default "PN Testleitung"), prints to standard output what it
' is told (open, close, dial, drop), and raises an open line's events for the lines that a person
' appends to the file named in LANMEDEX_TAPI_EVENTS (default tapi-events.txt in the current folder):
'   ring <callid> <number>   a call is offered
'   connect <callid>         the call is answered
'   hangup <callid>          the call ends
Imports System.IO
Imports System.Threading

Namespace Global.Traysoft.AddTapi

    Public Class TapiApp
        Private Shared aLines As TapiLine()

        Public Shared ReadOnly Property Lines As TapiLine()
            Get
                If aLines Is Nothing Then
                    Dim sNames As String = If(Environment.GetEnvironmentVariable("LANMEDEX_TAPI_LINES"), "PN Testleitung")
                    aLines = sNames.Split(";"c).Select(Function(s) New TapiLine(s)).ToArray()
                End If
                Return aLines
            End Get
        End Property
    End Class

    Public Class TapiCall
        Private Shared iLastID As Integer = 0
        Private ReadOnly oLine As TapiLine
        Public ReadOnly Property ID As Integer
        Public ReadOnly Property CallerID As String

        Friend Sub New(ByVal _ID As Integer, ByVal _CallerID As String, ByVal _Line As TapiLine)
            ID = If(_ID = 0, Interlocked.Increment(iLastID), _ID)
            CallerID = _CallerID
            oLine = _Line
        End Sub

        ''' <summary>
        ''' Ends the call, which raises its disconnect.
        ''' </summary>
        Public Sub Drop()
            Console.WriteLine("drop " & ID)
            oLine.Raise("hangup", Me)
        End Sub
    End Class

    Public Class TapiCallEventArgs
        Inherits EventArgs
        Public ReadOnly Property [Call] As TapiCall

        Friend Sub New(ByVal _Call As TapiCall)
            [Call] = _Call
        End Sub
    End Class

    Public Class TapiLine
        Public ReadOnly Property Name As String
        Public Event IncomingCall As EventHandler(Of TapiCallEventArgs)
        Public Event CallConnected As EventHandler(Of TapiCallEventArgs)
        Public Event CallDisconnected As EventHandler(Of TapiCallEventArgs)
        Private oWatch As Timer
        Private lRead As Long

        Friend Sub New(ByVal _Name As String)
            Name = _Name
        End Sub

        ''' <summary>
        ''' From now on the lines appended to the events file raise this line's events.
        ''' </summary>
        Public Sub Open(ByVal iMediaMode As Integer)
            Console.WriteLine("open " & Name & " " & iMediaMode)
            Dim fi As New FileInfo(EventFile())
            lRead = If(fi.Exists, fi.Length, 0)
            oWatch = New Timer(AddressOf Watch, Nothing, 200, 200)
        End Sub

        Public Sub Close()
            Console.WriteLine("close " & Name)
            If oWatch IsNot Nothing Then oWatch.Dispose()
            oWatch = Nothing
        End Sub

        Public Function MakeCall(ByVal sNumber As String) As TapiCall
            Console.WriteLine("dial " & sNumber)
            Return New TapiCall(0, sNumber, Me)
        End Function

        Private Shared Function EventFile() As String
            Return If(Environment.GetEnvironmentVariable("LANMEDEX_TAPI_EVENTS"), "tapi-events.txt")
        End Function

        ''' <summary>
        ''' Reads what was appended since the last look, once it ends with a whole line.
        ''' </summary>
        Private Sub Watch(ByVal state As Object)
            SyncLock Me
                If Not File.Exists(EventFile()) Then Return
                Using fs As New FileStream(EventFile(), FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                    If fs.Length < lRead Then lRead = 0
                    fs.Position = lRead
                    Dim sText As String = New StreamReader(fs).ReadToEnd()
                    If Not sText.EndsWith(vbLf) Then Return
                    lRead = fs.Length
                    For Each sLine As String In sText.Split(ChrW(10))
                        Dim a As String() = sLine.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                        If a.Length < 2 Then Continue For
                        Raise(a(0), New TapiCall(CInt(Val(a(1))), If(a.Length > 2, a(2), ""), Me))
                    Next
                End Using
            End SyncLock
        End Sub

        Friend Sub Raise(ByVal sWhat As String, ByVal oCall As TapiCall)
            Select Case sWhat
                Case "ring"
                    RaiseEvent IncomingCall(Me, New TapiCallEventArgs(oCall))
                Case "connect"
                    RaiseEvent CallConnected(Me, New TapiCallEventArgs(oCall))
                Case "hangup"
                    RaiseEvent CallDisconnected(Me, New TapiCallEventArgs(oCall))
            End Select
        End Sub
    End Class

End Namespace
