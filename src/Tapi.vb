Option Compare Text
Imports Traysoft.AddTapi

''' <summary>
''' The call bar's telephone line, through the TAPI component Traysoft.AddTapi: opens the line named
''' in the options, dials, hangs up, and hands the line's events to frmStart's handlers on the form's
''' thread.
''' </summary>
Public Class Tapi
    Private ReadOnly frm As frmStart
    Private WithEvents oLine As TapiLine
    ''' <summary>
    ''' The last call offered or dialled; HangUp drops it.
    ''' </summary>
    Private oCall As TapiCall

    Public Sub New(ByVal _frm As frmStart)
        frm = _frm
    End Sub

    Public Function LineNames() As String()
        Return TapiApp.Lines.Select(Function(l) l.Name).ToArray()
    End Function

    ''' <summary>
    ''' False when no line has this name.
    ''' </summary>
    Public Function OpenLineByName(ByVal sName As String) As Boolean
        For Each l As TapiLine In TapiApp.Lines
            If l.Name = sName Then
                l.Open(cEinst.TAPI_MediaMode)
                oLine = l
                Return True
            End If
        Next
        Return False
    End Function

    Public Sub CloseLineByName(ByVal sName As String)
        If oLine IsNot Nothing AndAlso oLine.Name = sName Then
            oLine.Close()
            oLine = Nothing
        End If
    End Sub

    ''' <summary>
    ''' The outside-line prefix TAPI_Amt goes before the number.
    ''' </summary>
    Public Sub Dial(ByVal sTel As String)
        oCall = oLine.MakeCall(cEinst.TAPI_Amt & sTel)
    End Sub

    Public Sub HangUp()
        If oCall IsNot Nothing Then oCall.Drop()
    End Sub

    Private Sub oLine_IncomingCall(sender As Object, e As TapiCallEventArgs) Handles oLine.IncomingCall
        oCall = e.Call
        frm.BeginInvoke(New MethodInvoker(Sub() frm.OnAnruf(e.Call.ID, "", e.Call.CallerID, e.Call.CallerID)))
    End Sub

    Private Sub oLine_CallConnected(sender As Object, e As TapiCallEventArgs) Handles oLine.CallConnected
        frm.BeginInvoke(New MethodInvoker(Sub() frm.OnCallConnected(e.Call.ID)))
    End Sub

    Private Sub oLine_CallDisconnected(sender As Object, e As TapiCallEventArgs) Handles oLine.CallDisconnected
        frm.BeginInvoke(New MethodInvoker(Sub() frm.OnCallDisconnected(e.Call.ID)))
    End Sub
End Class
