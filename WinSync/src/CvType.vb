' Converts loosely typed values to Integer, Short, Double, Boolean, String and dates without
' throwing, substituting a caller-supplied default whenever the conversion raises any exception.
' The numeric, Boolean and String helpers record success or failure in one shared flag,
' overwritten by each call. IsDate adds a minimum-year check on top of the CDate conversion.
Imports System

''' <summary>
''' Gestione safe delle conversioni per dar modo di poter duplicare i caratteri speciali
''' </summary>
''' <remarks></remarks>
Public Class CvType
    ''' <summary>
    ''' Shared by every caller and thread: set True at the start of each SafeInt, SafeShort,
    ''' SafeDouble, SafeBool and SafeString call and False when that call falls back to the default.
    ''' SafeDate and IsDate never touch it.
    ''' </summary>
    Private Shared _Valido As Boolean = False
    ''' <summary>
    ''' Convert.ToInt32 rounds numeric input half to even (2.5 gives 2, 3.5 gives 4). A string such
    ''' as "2.5" fails to parse and yields defaultValue, while Nothing converts to 0 without
    ''' failing.
    ''' </summary>
    Public Shared Function SafeInt(ByVal ToCnv As Object, Optional defaultValue As Integer = 0) As Integer
        _Valido = True
        Try
            SafeInt = Convert.ToInt32(ToCnv)
        Catch ex As Exception
            _Valido = False
            SafeInt = defaultValue
        End Try
    End Function
    ''' <summary>
    ''' Values outside -32768..32767 overflow, so SafeShort(40000) returns defaultValue.
    ''' </summary>
    Public Shared Function SafeShort(ByVal ToCnv As Object, Optional defaultValue As Short = 0) As Short
        _Valido = True
        Try
            SafeShort = Convert.ToInt16(ToCnv)
        Catch ex As Exception
            _Valido = False
            SafeShort = defaultValue
        End Try
    End Function

    Public Shared Function SafeDouble(ByVal ToCnv As Object, Optional defaultValue As Double = 0) As Double
        _Valido = True
        Try
            SafeDouble = Convert.ToDouble(ToCnv)
        Catch ex As Exception
            _Valido = False
            SafeDouble = defaultValue
        End Try
    End Function

    Public Shared Function SafeBool(ByVal ToCnv As Object, Optional defaultValue As Boolean = False) As Boolean
        _Valido = True
        Try
            SafeBool = Convert.ToBoolean(ToCnv)
        Catch ex As Exception
            _Valido = False
            SafeBool = defaultValue
        End Try
    End Function
    Public Shared Function SafeString(ByVal ToCnv As Object, Optional defaultValue As String = "") As String
        _Valido = True
        Try
            SafeString = Convert.ToString(ToCnv)
        Catch ex As Exception
            _Valido = False
            SafeString = defaultValue
        End Try
    End Function
    ''' <summary>
    ''' Returns Object so that the default can stay Nothing; CDate parses strings with the current
    ''' culture's date rules.
    ''' </summary>
    Public Shared Function SafeDate(ByVal ToCnv As Object, Optional defaultValue As Object = Nothing) As Object
        Try
            SafeDate = CDate(ToCnv)
        Catch ex As Exception
            SafeDate = defaultValue
        End Try
    End Function
    ''' <summary>
    ''' Example: a date in 1985 with the default yearMin of 1990 gives False. Anything CDate cannot
    ''' convert also gives False.
    ''' </summary>
    Public Shared Function IsDate(ByVal ToCnv As Object, Optional yearMin As Integer = 1990) As Boolean
        Try
            If CDate(ToCnv).Year < yearMin Then Return False
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

End Class
