' SqlServerStandIn: a stand-in for Microsoft SQL Server that speaks just the TDS that Mono's
' SqlClient uses and runs each statement on SQLite. This file: how a result column goes out,
' always as a nullable TDS type (INTN, DECIMALN, DATETIMEN or NVARCHAR).

Public Class ColumnType
    Private Shared ReadOnly Invariant As CultureInfo = CultureInfo.InvariantCulture
    Private Const IntN As Byte = &H26, DecimalN As Byte = &H6A, DateTimeN As Byte = &H6F, NVarChar As Byte = &HE7

    Public Token As Byte
    Public Length As Integer ' bytes; for NVARCHAR the maximum
    Public Precision As Integer, Scale As Integer

    Sub New(token As Byte, length As Integer)
        Me.Token = token
        Me.Length = length
    End Sub

    ' From the column's declared type, e.g. "DECIMAL(20,0)" or "NVARCHAR(50)".
    Shared Function FromDeclared(declared As String) As ColumnType
        Dim m = Regex.Match(declared.ToUpperInvariant(), "^\s*(\w+)\s*(?:\(\s*(\w+)\s*(?:,\s*(\d+))?)?")
        Dim size As Integer, hasSize = Integer.TryParse(m.Groups(2).Value, size)
        Select Case m.Groups(1).Value
            Case "INT" : Return New ColumnType(IntN, 4)
            Case "BIGINT" : Return New ColumnType(IntN, 8)
            Case "DATETIME" : Return New ColumnType(DateTimeN, 8)
            Case "DECIMAL"
                Dim precision = If(hasSize, size, 18)
                Dim length = If(precision <= 9, 5, If(precision <= 19, 9, If(precision <= 28, 13, 17)))
                Dim scale = m.Groups(3).Value
                Return New ColumnType(DecimalN, length) With {.Precision = precision, .Scale = If(scale = "", 0, CInt(scale))}
            Case Else
                Return New ColumnType(NVarChar, If(hasSize, size * 2, 8000))
        End Select
    End Function

    ' For a computed column, from its values: whole numbers as INT (COUNT is read with CInt/CDec)
    ' or BIGINT when one does not fit, anything else as NVARCHAR.
    Shared Function FromValues(values As List(Of Object)) As ColumnType
        Dim present = values.Where(Function(v) v IsNot DBNull.Value).ToList()
        If present.Count > 0 AndAlso present.All(Function(v) TypeOf v Is Long) Then
            Dim fits = present.All(Function(v) CLng(v) >= Integer.MinValue AndAlso CLng(v) <= Integer.MaxValue)
            Return New ColumnType(IntN, If(fits, 4, 8))
        End If
        Return New ColumnType(NVarChar, 2)
    End Function

    ' SQLite does not enforce lengths: widen an NVARCHAR to its longest value.
    Sub FitText(values As List(Of Object))
        If Token <> NVarChar Then Return
        For Each v In values
            If v IsNot DBNull.Value Then Length = Math.Max(Length, Convert.ToString(v, Invariant).Length * 2)
        Next
    End Sub

    Sub WriteTypeInfo(w As TokenWriter)
        w.U8(Token)
        If Token = NVarChar Then
            w.U16(Length)
            w.Raw(TokenWriter.Collation)
        Else
            w.U8(Length)
            If Token = DecimalN Then w.U8(Precision) : w.U8(Scale)
        End If
    End Sub

    Sub WriteValue(w As TokenWriter, value As Object)
        If Token = NVarChar Then
            WriteText(w, value)
        ElseIf value Is DBNull.Value Then
            w.U8(0)
        Else
            w.U8(Length)
            Select Case Token
                Case IntN : w.Raw(BitConverter.GetBytes(Convert.ToInt64(value, Invariant)).Take(Length).ToArray())
                Case DateTimeN ' days since 1900-01-01, then 1/300 s since midnight
                    Dim d = Convert.ToDateTime(value, Invariant)
                    w.I32((d.Date - New Date(1900, 1, 1)).Days)
                    w.I32(CInt(Math.Min(25919999, Math.Round(d.TimeOfDay.TotalMilliseconds * 3 / 10))))
                Case DecimalN ' sign byte (1 = positive), then the unscaled magnitude
                    Dim d = Math.Round(Convert.ToDecimal(value, Invariant), Scale)
                    Dim unscaled = Decimal.Truncate(Math.Abs(d) * CDec(Math.Pow(10, Scale)))
                    Dim magnitude(15) As Byte
                    Buffer.BlockCopy(Decimal.GetBits(unscaled), 0, magnitude, 0, 12)
                    w.U8(If(d < 0, 0, 1))
                    w.Raw(magnitude.Take(Length - 1).ToArray())
            End Select
        End If
    End Sub

    ' NVARCHAR: NULL is length 0xFFFF.
    Private Sub WriteText(w As TokenWriter, value As Object)
        If value Is DBNull.Value Then
            w.U16(&HFFFF)
            Return
        End If
        Dim bytes = Encoding.Unicode.GetBytes(Convert.ToString(value, Invariant))
        w.U16(bytes.Length)
        w.Raw(bytes)
    End Sub
End Class
