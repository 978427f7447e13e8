' Stand-in for SQL Server: writes the tokens of a TDS reply.
Imports System.IO
Imports System.Text
Imports Npgsql

Public Class TokenWriter

    Private ReadOnly m_buffer As New MemoryStream
    Private ReadOnly w As New BinaryWriter(m_buffer, Encoding.Unicode)

    Public Function ToArray() As Byte()
        w.Flush()
        Return m_buffer.ToArray()
    End Function

    Private Sub BVarchar(s As String)
        w.Write(CByte(s.Length))
        w.Write(Encoding.Unicode.GetBytes(s))
    End Sub

    Private Sub UsVarchar(s As String)
        w.Write(CUShort(s.Length))
        w.Write(Encoding.Unicode.GetBytes(s))
    End Sub

    ' Writes a token whose body is prefixed by its length in two bytes.
    Private Sub Sized(token As Byte, body As Action(Of TokenWriter))
        Dim inner As New TokenWriter
        body(inner)
        Dim bytes = inner.ToArray()
        w.Write(token)
        w.Write(CUShort(bytes.Length))
        w.Write(bytes)
    End Sub

    Public Sub EnvChange(type As Byte, newValue As String, oldValue As String)
        Sized(&HE3, Sub(t)
                        t.w.Write(type)
                        t.BVarchar(newValue)
                        t.BVarchar(oldValue)
                    End Sub)
    End Sub

    Public Sub EnvChangeBytes(type As Byte, newValue As Byte(), oldValue As Byte())
        Sized(&HE3, Sub(t)
                        t.w.Write(type)
                        t.w.Write(CByte(newValue.Length))
                        t.w.Write(newValue)
                        t.w.Write(CByte(oldValue.Length))
                        t.w.Write(oldValue)
                    End Sub)
    End Sub

    Public Sub LoginAck()
        Sized(&HAD, Sub(t)
                        t.w.Write(CByte(1))
                        ' The same TDS version and server version are acknowledged whatever the
                        ' client asked for in LOGIN7, where SQL Server answers with the version
                        ' agreed on.
                        t.w.Write(New Byte() {&H74, 0, 0, 4}) ' TDS 7.4
                        t.BVarchar("Microsoft SQL Server")
                        t.w.Write(New Byte() {15, 0, 7, 208})
                    End Sub)
    End Sub

    Public Sub ErrorToken(number As Integer, message As String, procName As String)
        Sized(&HAA, Sub(t)
                        t.w.Write(number)
                        t.w.Write(CByte(1))
                        t.w.Write(CByte(16))
                        t.UsVarchar(message)
                        t.BVarchar("Reporting20-Standin")
                        t.BVarchar(procName)
                        t.w.Write(1)
                    End Sub)
    End Sub

    Public Sub ReturnStatus(value As Integer)
        w.Write(CByte(&H79))
        w.Write(value)
    End Sub

    Public Function Done(token As Byte, status As UShort, count As Long) As TokenWriter
        w.Write(token)
        w.Write(status)
        w.Write(CUShort(&HC1))
        w.Write(count)
        Return Me
    End Function

    ' Column metadata and rows. Strings and bytes go as nvarchar(max) and varbinary(max) (PLP).
    Public Function ResultSet(reader As NpgsqlDataReader) As Long
        Dim n = reader.FieldCount
        Dim kinds(n - 1) As TypeCode
        Dim isBytes(n - 1) As Boolean
        w.Write(CByte(&H81))
        w.Write(CUShort(n))
        For i = 0 To n - 1
            Dim t = reader.GetFieldType(i)
            isBytes(i) = t Is GetType(Byte())
            kinds(i) = Type.GetTypeCode(t)
            w.Write(0UI)
            w.Write(CUShort(1))
            If isBytes(i) Then
                w.Write(New Byte() {&HA5, &HFF, &HFF})
            Else
                Select Case kinds(i)
                    Case TypeCode.Int16, TypeCode.Int32 : w.Write(New Byte() {&H26, 4})
                    Case TypeCode.Int64 : w.Write(New Byte() {&H26, 8})
                    Case TypeCode.Boolean : w.Write(New Byte() {&H68, 1})
                    ' Decimal columns go out as 8-byte floats rather than as decimal, as SQL
                    ' Server would send them, so digits beyond double precision are lost.
                    Case TypeCode.Decimal, TypeCode.Double, TypeCode.Single : w.Write(New Byte() {&H6D, 8})
                    Case TypeCode.DateTime : w.Write(New Byte() {&H6F, 8})
                    ' Every other type, including GUID and time-of-day values that SQL Server
                    ' sends in their own types, goes out as nvarchar(max) text.
                    Case Else : w.Write(New Byte() {&HE7, &HFF, &HFF, &H9, &H4, &HD0, &H0, &H34})
                End Select
            End If
            BVarchar(reader.GetName(i))
        Next
        Dim count As Long = 0
        While reader.Read()
            count += 1
            w.Write(CByte(&HD1))
            For i = 0 To n - 1
                Dim v = reader.GetValue(i)
                If isBytes(i) Then
                    Plp(If(TypeOf v Is DBNull, Nothing, DirectCast(v, Byte())))
                    Continue For
                End If
                Select Case kinds(i)
                    Case TypeCode.Int16, TypeCode.Int32, TypeCode.Int64, TypeCode.Boolean, TypeCode.Decimal, TypeCode.Double, TypeCode.Single, TypeCode.DateTime
                        FixedValue(kinds(i), v)
                    Case Else
                        Plp(If(TypeOf v Is DBNull, Nothing, Encoding.Unicode.GetBytes(Convert.ToString(v, Globalization.CultureInfo.InvariantCulture))))
                End Select
            Next
        End While
        Return count
    End Function

    Private Sub FixedValue(kind As TypeCode, v As Object)
        If TypeOf v Is DBNull Then
            w.Write(CByte(0))
            Return
        End If
        Select Case kind
            Case TypeCode.Int16, TypeCode.Int32 : w.Write(CByte(4)) : w.Write(Convert.ToInt32(v))
            Case TypeCode.Int64 : w.Write(CByte(8)) : w.Write(Convert.ToInt64(v))
            Case TypeCode.Boolean : w.Write(CByte(1)) : w.Write(CByte(If(CBool(v), 1, 0)))
            Case TypeCode.DateTime
                Dim d = CDate(v)
                w.Write(CByte(8))
                w.Write(CInt((d.Date - New DateTime(1900, 1, 1)).TotalDays))
                w.Write(CUInt(Math.Round(d.TimeOfDay.TotalMilliseconds * 0.3)))
            Case Else : w.Write(CByte(8)) : w.Write(Convert.ToDouble(v))
        End Select
    End Sub

    Private Sub Plp(data As Byte())
        If data Is Nothing Then
            w.Write(UInt64.MaxValue)
            Return
        End If
        w.Write(CULng(data.Length))
        If data.Length > 0 Then
            w.Write(CUInt(data.Length))
            w.Write(data)
        End If
        w.Write(0UI)
    End Sub

End Class
