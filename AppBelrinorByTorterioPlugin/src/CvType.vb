''' <summary>
''' Converts loosely typed values into Integer, Short, Double, Boolean, String or Date without
''' throwing. Each method tries the standard Convert or CDate conversion and returns the caller's
''' default when that throws. The five Safe methods other than SafeDate also set the shared flag
''' _Valido to True before the attempt and to False in the catch, so it reflects the latest of those
''' calls from any caller.
''' </summary>
Public Class CvType
    Private Shared _Valido As Boolean = False

    Public Shared Function SafeInt(ByVal ToCnv As Object, Optional ByVal defaultValue As Integer = 0) As Integer
        _Valido = True
        Try
            Return Convert.ToInt32(ToCnv)
        Catch ex As Exception
            _Valido = False
            Return defaultValue
        End Try
    End Function

    Public Shared Function SafeShort(ByVal ToCnv As Object, Optional ByVal defaultValue As Short = 0) As Short
        _Valido = True
        Try
            Return Convert.ToInt16(ToCnv)
        Catch ex As Exception
            _Valido = False
            Return defaultValue
        End Try
    End Function

    Public Shared Function SafeDouble(ByVal ToCnv As Object, Optional ByVal defaultValue As Double = 0) As Double
        _Valido = True
        Try
            Return Convert.ToDouble(ToCnv)
        Catch ex As Exception
            _Valido = False
            Return defaultValue
        End Try
    End Function

    Public Shared Function SafeBool(ByVal ToCnv As Object, Optional ByVal defaultValue As Boolean = False) As Boolean
        _Valido = True
        Try
            Return Convert.ToBoolean(ToCnv)
        Catch ex As Exception
            _Valido = False
            Return defaultValue
        End Try
    End Function

    Public Shared Function SafeString(ByVal ToCnv As Object, Optional ByVal defaultValue As String = "") As String
        _Valido = True
        Try
            Return Convert.ToString(ToCnv)
        Catch ex As Exception
            _Valido = False
            Return defaultValue
        End Try
    End Function

    ''' <summary>
    ''' Returns Object rather than Date so the default can stay Nothing, letting callers tell a
    ''' failed conversion from a real date.
    ''' </summary>
    Public Shared Function SafeDate(ByVal ToCnv As Object, Optional ByVal defaultValue As Object = Nothing) As Object
        Try
            Return CDate(ToCnv)
        Catch ex As Exception
            Return defaultValue
        End Try
    End Function

    Public Shared Function IsDate(ByVal ToCnv As Object, Optional ByVal yearMin As Integer = 1990) As Boolean
        Try
            ' Dates earlier than yearMin count as invalid: with the default 1990, a value parsing
            ' to 15 March 1985 gives False.
            If CDate(ToCnv).Year < yearMin Then Return False
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function


End Class
