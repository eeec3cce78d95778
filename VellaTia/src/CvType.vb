Public Class CvType
    ''' <summary>
    ''' Records whether the last SafeInt, SafeShort, SafeDouble, SafeBool or SafeString call
    ''' converted; SafeDate and IsDate leave it unchanged. It is Shared, so every call overwrites
    ''' it.
    ''' </summary>
    Private Shared _Valido As Boolean = False

    Public Shared Function SafeInt(ByVal ToCnv As Object, Optional ByVal defaultValue As Integer = 0) As Integer
        ' Converte un valore a Integer associando un valore di default se non è convertibile
        ' Es.    Dim Test = CvType.SafeInt(Me("Text").ToString)
        _Valido = True
        Try
            ' Nothing gives 0. A string like "3.7" throws and returns defaultValue, while the
            ' Double 3.7 rounds to 4 and 2.5 rounds to 2.
            Return Convert.ToInt32(ToCnv)
        Catch ex As Exception
            _Valido = False
            Return defaultValue
        End Try
    End Function
    Public Shared Function SafeShort(ByVal ToCnv As Object, Optional ByVal defaultValue As Short = 0) As Short
        ' Converte un valore a Short associando un valore di default se non è convertibile
        ' Es.    Dim Test = CvType.SafeShort(Me("Text").ToString)
        _Valido = True
        Try
            ' Values outside -32768..32767, e.g. 40000, overflow and return defaultValue.
            Return Convert.ToInt16(ToCnv)
        Catch ex As Exception
            _Valido = False
            Return defaultValue
        End Try
    End Function

    Public Shared Function SafeDouble(ByVal ToCnv As Object, Optional ByVal defaultValue As Double = 0) As Double
        ' Converte un valore a Doouble associando un valore di default se non è convertibile
        ' Es.    Dim Test = CvType.SafeDouble(Me("Text").ToString)
        _Valido = True
        Try
            ' Nothing gives 0, and strings are parsed with the current culture.
            Return Convert.ToDouble(ToCnv)
        Catch ex As Exception
            _Valido = False
            Return defaultValue
        End Try
    End Function
    Public Shared Function SafeBool(ByVal ToCnv As Object, Optional ByVal defaultValue As Boolean = False) As Boolean
        ' Converte un valore a Boolean associando un valore di default se non è convertibile
        ' Es.    Dim Test = CvType.SafeBool(Me("Text").ToString)
        _Valido = True
        Try
            ' Strings must be "True" or "False" in any case; "1" returns defaultValue, while the
            ' number 1 gives True.
            Return Convert.ToBoolean(ToCnv)
        Catch ex As Exception
            _Valido = False
            Return defaultValue
        End Try
    End Function
    Public Shared Function SafeString(ByVal ToCnv As Object, Optional ByVal defaultValue As String = "") As String
        ' Converte un valore a String associando un valore di default se non è convertibile
        ' Es.    Dim Test = CvType.SafeString(Me("Text"))
        _Valido = True
        Try
            ' Nothing gives an empty string, not defaultValue.
            Return Convert.ToString(ToCnv)
        Catch ex As Exception
            _Valido = False
            Return defaultValue
        End Try
    End Function

    ''' <summary>
    ''' Returns Object, so the caller gets either a Date or defaultValue, which may be Nothing.
    ''' </summary>
    Public Shared Function SafeDate(ByVal ToCnv As Object, Optional defaultValue As Object = Nothing) As Object
        ' Converte un valore in Date associando un valore di default se non è convertibile
        ' Es.    Dim Test = CvType.SafeDate(Me("Text").ToString, Nothing)
        Try
            Return CDate(ToCnv)
        Catch ex As Exception
            Return defaultValue
        End Try
    End Function
    Public Shared Function IsDate(ByVal ToCnv As Object, Optional yearMin As Integer = 1990) As Boolean
        ' Verifica se un valore è una data con anno non inferiore a yearMin
        ' Es.    Dim Test = CvType.IsDate(Me("Text").ToString)
        Try
            ' A date in 1985 with the default yearMin of 1990 gives False, and anything CDate
            ' cannot convert also gives False.
            If CDate(ToCnv).Year < yearMin Then Return False
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
End Class
