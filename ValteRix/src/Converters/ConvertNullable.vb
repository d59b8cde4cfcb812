Option Explicit On
Option Infer Off

Namespace Converters
Public Class ConvertNullable

    ' The numeric nullable Sub routines
    ''' <summary>
    ''' This sub routine converts the given specific type to a nullable
    ''' depending one if the input has a value or if it is nothing/null
    ''' </summary>
    ''' <param name="value">If value is supposed to be Nothing, then Nullable.HasValue is False. Otherwise, Nullable.HasValue is true.</param>
    ''' <returns>Nullable(Of Int64)</returns>
    Public Shared Function ToInt64(ByVal value As Object) As Int64?
        Return If(value Is Nothing, New Int64?(), New Int64?(CLng(value)))
    End Function

    Public Shared Function ToInt32(ByVal value As Object) As Int32?
        Return If(value Is Nothing, New Int32?(), New Int32?(CInt(value)))
    End Function

    Public Shared Function ToInt16(ByVal value As Object) As Int16?
        Return If(value Is Nothing, New Int16?(), New Int16?(CShort(value)))
    End Function

    Public Shared Function ToUInt64(ByVal value As Object) As UInt64?
        Return If(value Is Nothing, New UInt64?(), New UInt64?(CULng(value)))
    End Function

    Public Shared Function ToUInt32(ByVal value As Object) As UInt32?
        Return If(value Is Nothing, New UInt32?(), New UInt32?(CUInt(value)))
    End Function

    Public Shared Function ToUInt16(ByVal value As Object) As UInt16?
        Return If(value Is Nothing, New UInt16?(), New UInt16?(CUShort(value)))
    End Function

    Public Shared Function ToBoolean(ByVal value As Object) As Boolean?
        Return If(value Is Nothing, New Boolean?(), New Boolean?(CBool(value)))
    End Function

    Public Shared Function ToGuid(ByVal value As Object) As Guid?
        Return If(value Is Nothing, New Guid?(), DirectCast(value, Guid?))
    End Function

    ''' <summary>
    ''' This sub routine converts the given specific type to a nullable
    ''' depending one if the input has a value or if it is nothing/null
    ''' </summary>
    ''' <param name="value">If value is supposed to be Nothing, then Nullable.HasValue is False. Otherwise, Nullable.HasValue is true.</param>
    ''' <returns>Nullable(Of Datetime)</returns>
    Public Shared Function ToDateTime(ByVal value As Object) As DateTime?
        Return If(value Is Nothing, New DateTime?(), DirectCast(value, DateTime?))
    End Function

    Public Shared Function ToDouble(ByVal value As Object) As Double?
        Return If(value Is Nothing, New Double?(), DirectCast(value, Double?))
    End Function

End Class
End Namespace
