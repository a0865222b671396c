' Reports errors: msgError shows the exception in a message box and then logs it. The
' WriteErrorLog overloads add a timestamped entry to Error.txt in the application folder and
' rotate the file by size. DeleteOldErrorFiles removes error text files in that folder by age.
Option Compare Text

Imports System.IO

Module modSonst

    Public Sub msgError(ex As Exception)
        Try
            MsgBox(ex.Message & vbCrLf & ex.StackTrace, MsgBoxStyle.OkOnly, "PN Tapi Tool Hinweismeldung")
            WriteErrorLog(ex)
        Catch ex1 As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Builds the log text from the exception's message and stack trace and passes it to the
    ''' two-argument overload.
    ''' </summary>
    Public Sub WriteErrorLog(ex As Exception)
        Try
            WriteErrorLog(ex, ex.Message & vbCrLf & ex.StackTrace)
        Catch ex1 As Exception

        End Try
    End Sub
    Public Sub WriteErrorLog(ex As Exception, ErrorMessage As String)

        Try
            Dim sFile As String = ApplicationPath() & "\" & "Error.txt"

            If sFile <> "" Then
                Dim fs As FileStream
                Dim sw As StreamWriter
                Dim fi As New FileInfo(sFile)

                If fi.Exists Then
                    ' Once the log exceeds 2 MB (2 * 1024 * 1024 = 2,097,152 bytes), it is renamed
                    ' with a date prefix, e.g. yyyy-MM-dd_Error.txt, and a new Error.txt is
                    ' started. If that day's file already exists, the log is appended to it.
                    If fi.Length > ((1024 * 1024) * 2) Then
                        Dim FileName As String = fi.DirectoryName & "\" & Format(Now(), "yyyy-MM-dd") & "_" & fi.Name
                        If File.Exists(FileName) Then
                            File.AppendAllText(FileName, File.ReadAllText(sFile))
                            fi.Delete()
                        Else
                            fi.MoveTo(FileName)
                        End If
                    End If
                End If
                ' OpenOrCreate with write access does not truncate, and the Seek to the end below
                ' makes each entry append; without it, new text would overwrite the start of the
                ' file.
                fs = New FileStream(sFile, FileMode.OpenOrCreate, FileAccess.Write)
                sw = New StreamWriter(fs)
                Try
                    sw.BaseStream.Seek(0, SeekOrigin.End)

                    ' Each entry is a blank line, the current date and time, the message, and a
                    ' dashed separator line.
                    sw.WriteLine()
                    sw.Write(Now())
                    sw.Write(" " & ErrorMessage & vbNewLine & "---------------------------------------------------------------------------------------------------------------------------------")
                Finally
                    sw.Close()
                    fs.Close()
                End Try

            End If
        Catch ex1 As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Any file in the application folder whose name contains "Error" qualifies, including
    ''' date-prefixed rotated logs. Under Option Compare Text the extension check is
    ''' case-insensitive, so ".TXT" also matches. With DaysToDeleteErrorFiles set to 30, files last
    ''' accessed 30 or more days ago are deleted. A file that fails to delete is reported and the
    ''' loop goes on.
    ''' </summary>
    Public Sub DeleteOldErrorFiles()
        Try
            For Each s As String In My.Computer.FileSystem.GetFiles(
              ModAf.ApplicationPath)
                Dim fi As New FileInfo(s)
                If fi.Name.Contains("Error") Then
                    If fi.Extension = ".txt" Then
                        If fi.LastAccessTime <= Now.AddDays(-cEinst.DaysToDeleteErrorFiles) Then
                            Try
                                fi.Delete()
                            Catch ex As Exception
                                msgError(ex)
                            End Try

                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            msgError(ex)
        End Try
    End Sub
    Public Sub WriteError(sError As String)

    End Sub

    Public Sub WriteHis(sAction As String)

    End Sub
End Module
