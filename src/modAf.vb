Option Compare Text

''' <summary>
''' The program's folder and the tolerant conversions. Each c_ function turns Nothing, DBNull or a
''' value it can't convert into the type's empty value ("", 0, False, Date.MinValue) instead of
''' throwing.
''' </summary>
Module modAf

    ''' <summary>
    ''' The folder of the program, without a closing separator.
    ''' </summary>
    Public Function ApplicationPath() As String
        Return IO.Path.GetDirectoryName(GetType(modAf).Assembly.Location)
    End Function

    Private Function Convert(Of T)(ByVal v As Object, ByVal fConvert As Func(Of Object, T)) As T
        Try
            If v Is Nothing OrElse IsDBNull(v) Then Return Nothing
            Return fConvert(v)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Function c_str(ByVal v As Object) As String
        Return If(Convert(v, Function(x) CStr(x)), "")
    End Function

    ''' <summary>
    ''' At most iLen characters from the left, e.g. c_left("1.0.0", 3) gives "1.0".
    ''' </summary>
    Public Function c_left(ByVal v As Object, ByVal iLen As Integer) As String
        Return Left(c_str(v), iLen)
    End Function

    Public Function c_len(ByVal v As Object) As Integer
        Return Len(c_str(v))
    End Function

    ''' <summary>
    ''' A Double is rounded as CInt does, to the even number at .5.
    ''' </summary>
    Public Function c_int(ByVal v As Object) As Integer
        Return Convert(v, Function(x) CInt(x))
    End Function

    Public Function c_lng(ByVal v As Object) As Long
        Return Convert(v, Function(x) CLng(x))
    End Function

    Public Function c_dbl(ByVal v As Object) As Double
        Return Convert(v, Function(x) CDbl(x))
    End Function

    ''' <summary>
    ''' Reads "True"/"False" and numbers; any number but 0 is True.
    ''' </summary>
    Public Function c_bool(ByVal v As Object) As Boolean
        Return Convert(v, Function(x) CBool(x))
    End Function

    ''' <summary>
    ''' Reads dates and text such as "yyyy-MM-dd".
    ''' </summary>
    Public Function c_Date(ByVal v As Object) As Date
        Return Convert(v, Function(x) CDate(x))
    End Function

End Module
