Imports System.Data.SqlClient

Namespace RenleTro.Data

    ''' <summary>
    ''' Builds typed SqlParameters and reads reader values, turning DBNull into a default.
    ''' </summary>
    Public NotInheritable Class SqlConnectionManager

        Public Shared Function AsSqlParameter(name As String, value As Integer) As SqlParameter
            Return New SqlParameter(name, SqlDbType.Int) With {.Value = value}
        End Function

        ''' <summary>
        ''' SqlClient takes no UShort, so the value goes as an Int.
        ''' </summary>
        Public Shared Function AsSqlParameter(name As String, value As UShort) As SqlParameter
            ' Every UShort, up to 65535, fits an Int, so CInt cannot overflow.
            Return New SqlParameter(name, SqlDbType.Int) With {.Value = CInt(value)}
        End Function

        Public Shared Function AsSqlParameter(name As String, value As Long) As SqlParameter
            Return New SqlParameter(name, SqlDbType.BigInt) With {.Value = value}
        End Function

        Public Shared Function AsSqlParameter(name As String, value As Boolean) As SqlParameter
            Return New SqlParameter(name, SqlDbType.Bit) With {.Value = value}
        End Function

        Public Shared Function AsSqlParameter(name As String, value As Date) As SqlParameter
            ' SqlDbType.DateTime covers a narrower range than Date, so a default Date (Nothing) is
            ' out of range when the command runs.
            Return New SqlParameter(name, SqlDbType.DateTime) With {.Value = value}
        End Function

        ''' <summary>
        ''' Text longer than size is cut to size; with NullIfEmpty an empty or missing text goes as NULL.
        ''' </summary>
        Public Shared Function AsSqlParameter(name As String, value As String, size As Integer, Optional NullIfEmpty As Boolean = False) As SqlParameter
            ' size also becomes the declared length; for example size 4 with "ABCDEF" sends
            ' "ABCD".
            Dim param As New SqlParameter(name, SqlDbType.NVarChar, size)
            If String.IsNullOrEmpty(value) Then
                ' CObj gives both branches the type Object; DBNull and String have no common type
                ' otherwise.
                param.Value = If(NullIfEmpty, CObj(DBNull.Value), String.Empty)
            ElseIf value.Length > size Then
                param.Value = value.Substring(0, size)
            Else
                param.Value = value
            End If
            Return param
        End Function

        ''' <summary>
        ''' Trimming happens after the null check, so a value of spaces with TrimValue gives an
        ''' empty string, not defaultValue.
        ''' </summary>
        Public Shared Function GetStringValue(value As Object, Optional defaultValue As String = "", Optional TrimValue As Boolean = False) As String
            If IsNull(value) Then Return defaultValue
            Return If(TrimValue, CStr(value).Trim(), CStr(value))
        End Function

        Public Shared Function GetDateValue(value As Object, Optional defaultValue As Date = Nothing) As Date
            If IsNull(value) Then Return defaultValue
            ' CDate converts rather than casts, so a text value is parsed, and one that cannot
            ' convert throws InvalidCastException.
            Return CDate(value)
        End Function

        Public Shared Function GetDecimalValue(value As Object, Optional defaultValue As Decimal = 0) As Decimal
            If IsNull(value) Then Return defaultValue
            Return CDec(value)
        End Function

        Public Shared Function GetLongValue(value As Object, Optional defaultValue As Long = 0) As Long
            If IsNull(value) Then Return defaultValue
            ' CLng rounds to the nearest even number, so a Decimal 2.5 reads as 2 and 3.5 as 4.
            Return CLng(value)
        End Function

        Public Shared Function GetIntegerValue(value As Object, Optional defaultValue As Integer = 0) As Integer
            If IsNull(value) Then Return defaultValue
            ' A value outside the Integer range, such as a bigint 3000000000, throws
            ' OverflowException.
            Return CInt(value)
        End Function

        Public Shared Function GetULongValue(value As Object, Optional defaultValue As ULong = 0) As ULong
            If IsNull(value) Then Return defaultValue
            ' A negative value throws OverflowException.
            Return CULng(value)
        End Function

        Public Shared Function GetDoubleValue(value As Object, Optional defaultValue As Double = 0) As Double
            If IsNull(value) Then Return defaultValue
            Return CDbl(value)
        End Function

        Public Shared Function GetCharValue(value As Object, Optional defaultValue As Char = " "c) As Char
            ' An empty text also gives defaultValue; for longer text only the first character is
            ' kept, so "AB" reads as "A".
            If IsNull(value) OrElse CStr(value).Length = 0 Then Return defaultValue
            Return CStr(value)(0)
        End Function

        ''' <summary>
        ''' Each Get method calls this first, so Nothing and DBNull both give that method's default.
        ''' </summary>
        Private Shared Function IsNull(value As Object) As Boolean
            Return value Is Nothing OrElse TypeOf value Is DBNull
        End Function

    End Class

End Namespace
