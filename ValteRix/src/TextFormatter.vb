''' <summary>
''' Builds a fixed-column plain-text report in one StringBuilder that lasts as long as the instance.
''' Every data row goes through InternalAppend, which pads an offset cell to 13 characters, a type
''' cell to 10 and a data cell to 43, then adds an optional information text. InternalCreateHeader
''' writes matching column captions after each title. The many Append overloads differ only in how
''' they turn a value into text: overloads that take a Long write it as an 8-digit hex offset, and
''' the others leave that cell blank. Callers append in reading order and call ToString at the end,
''' because nothing is ever removed or reordered.
''' </summary>
Public Class TextFormatter
    Private ReadOnly oTextBuilder As Text.StringBuilder
    ''' <summary>
    ''' This horizontal rule goes under every title. At 108 dashes it is wider than the 66
    ''' characters of the three padded columns, which leaves room for the information text.
    ''' </summary>
    Private ReadOnly Line As String = New String("-", 108)

    Public Sub New()
        oTextBuilder = New Text.StringBuilder
        ' Every report starts with a generation stamp and a blank line. Now is formatted with the
        ' current culture, so the stamp's layout depends on machine settings.
        oTextBuilder.AppendFormat("Report generated on {0}", Now).AppendLine().AppendLine()
    End Sub

    ''' <summary>
    ''' Returns everything appended so far without clearing it, so a second call returns the same
    ''' text plus anything added since.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return oTextBuilder.ToString
    End Function

    ''' <summary>
    ''' Opens a section with the title line, the rule, the column captions and then a blank line
    ''' before the rows.
    ''' </summary>
    Public Sub AppendTitle(title As String)
        oTextBuilder.AppendLine(title)
        oTextBuilder.AppendLine(Line)
        InternalCreateHeader()
        oTextBuilder.AppendLine()
    End Sub

    Public Sub AppendTitle(offset As Long, title As String)
        ' For offset 4096 this gives "0x00001000  title". X8 pads to at least eight digits but
        ' never truncates, so larger offsets push the title further right.
        Dim strOffset As String = String.Format("0x{0:X8}  {1}", offset, title)
        oTextBuilder.AppendLine(strOffset)
        oTextBuilder.AppendLine(Line)
        InternalCreateHeader()
        oTextBuilder.AppendLine()
    End Sub

    ''' <summary>
    ''' Writes a subtitle between blank lines. The 13 spaces leave the offset column empty, so the
    ''' subtitle starts under the Type column.
    ''' </summary>
    Public Sub AppendSubTitle(subTitle As String)
        Dim offset As String = String.Empty
        oTextBuilder.AppendLine()
        oTextBuilder.Append(offset.PadRight(13))
        oTextBuilder.AppendLine(subTitle.PadRight(43))
        oTextBuilder.AppendLine()
    End Sub

    Public Sub AppendSubTitle(offset As Long, subTitle As String)
        ' Same layout as the overload above, but with the offset in the first column: offset 16
        ' gives "0x00000010", padded to 13.
        Dim strOffset As String = String.Format("0x{0:X8}", offset)
        oTextBuilder.AppendLine()
        oTextBuilder.Append(strOffset.PadRight(13))
        oTextBuilder.AppendLine(subTitle.PadRight(43))
        oTextBuilder.AppendLine()
    End Sub

    ''' <summary>
    ''' Same as AppendSubTitle without the leading blank line, for a subtitle that follows a row or
    ''' heading directly.
    ''' </summary>
    Public Sub AppendSubTitle2(subTitle As String)
        Dim offset As String = String.Empty
        oTextBuilder.Append(offset.PadRight(13))
        oTextBuilder.AppendLine(subTitle.PadRight(43))
        oTextBuilder.AppendLine()
    End Sub

    Public Sub AppendSubTitle2(offset As Long, subTitle As String)
        Dim strOffset As String = String.Format("0x{0:X8}", offset)
        oTextBuilder.Append(strOffset.PadRight(13))
        oTextBuilder.AppendLine(subTitle.PadRight(43))
        oTextBuilder.AppendLine()
    End Sub

    Public Sub AppendLine()
        oTextBuilder.AppendLine()
    End Sub

    ''' <summary>
    ''' Passes the text straight to the builder, so it is not padded into columns.
    ''' </summary>
    Public Sub AppendLine(value As String)
        oTextBuilder.AppendLine(value)
    End Sub

    ''' <summary>
    ''' The type name comes from the runtime type with "System." removed, giving "Byte" here. A byte
    ''' 10 is shown as "0x0A".
    ''' </summary>
    Public Sub Append(value As Byte, Optional information As String = "")
        Dim offset As String = String.Empty
        Dim type As String = value.GetType.ToString.Replace("System.", String.Empty)
        Dim data As String = String.Format("0x{0:X2}", value)
        ' An empty or omitted information text selects the three-cell row, which ends after the
        ' padded data cell.
        If String.IsNullOrEmpty(information) Then
            InternalAppend(offset, type, data)
        Else
            InternalAppend(offset, type, data, information)
        End If
    End Sub

    ''' <summary>
    ''' The offset overloads format the Long as at least eight hex digits, so offset 255 becomes
    ''' "0x000000FF". Otherwise they match the overload without an offset.
    ''' </summary>
    Public Sub Append(offset As Long, value As Byte, Optional information As String = "")
        Dim strOffset As String = String.Format("0x{0:X8}", offset)
        Dim type As String = value.GetType.ToString.Replace("System.", String.Empty)
        Dim data As String = String.Format("0x{0:X2}", value)
        If String.IsNullOrEmpty(information) Then
            InternalAppend(strOffset, type, data)
        Else
            InternalAppend(strOffset, type, data, information)
        End If
    End Sub

    Public Sub AppendString(value As String)
        Dim offset As String = String.Empty
        ' The type cell always reads "String". The value must not be Nothing, because GetType is
        ' called on it before anything is written. The text is written unchanged, so a value
        ' longer than 43 characters pushes the information cell right.
        Dim type As String = value.GetType.ToString.Replace("System.", String.Empty)
        InternalAppend(offset, type, value)
    End Sub

    Public Sub AppendString(value As String, information As String)
        Dim offset As String = String.Empty
        Dim type As String = value.GetType.ToString.Replace("System.", String.Empty)
        InternalAppend(offset, type, value, information)
    End Sub

    Public Sub AppendString(offset As Long, value As String)
        Dim strOffset As String = String.Format("0x{0:X8}", offset)
        Dim type As String = value.GetType.ToString.Replace("System.", String.Empty)
        InternalAppend(strOffset, type, value)
    End Sub

    Public Sub AppendString(offset As Long, value As String, information As String)
        Dim strOffset As String = String.Format("0x{0:X8}", offset)
        Dim type As String = value.GetType.ToString.Replace("System.", String.Empty)
        InternalAppend(strOffset, type, value, information)
    End Sub

    Public Sub Append(value As Byte(), Optional information As String = "")
        Dim offset As String = String.Empty
        ' GetType on an array gives "System.Byte[]", so the type cell reads "Byte[]".
        Dim type As String = value.GetType.ToString.Replace("System.", String.Empty)
        ' BitConverter yields "01-AB-FF", and replacing the dashes gives "01 AB FF". Each byte
        ' adds three characters, less one overall, so 14 bytes (41 characters) fit the 43-wide
        ' cell, while 15 bytes (44) already push the information text right.
        Dim data As String = BitConverter.ToString(value).Replace("-"c, " "c)
        If String.IsNullOrEmpty(information) Then
            InternalAppend(offset, type, data)
        Else
            InternalAppend(offset, type, data, information)
        End If
    End Sub

    Public Sub Append(offset As Long, value As Byte(), Optional information As String = "")
        Dim strOffset As String = String.Format("0x{0:X8}", offset)
        Dim type As String = value.GetType.ToString.Replace("System.", String.Empty)
        Dim data As String = BitConverter.ToString(value).Replace("-"c, " "c)
        If String.IsNullOrEmpty(information) Then
            InternalAppend(strOffset, type, data)
        Else
            InternalAppend(strOffset, type, data, information)
        End If
    End Sub

    Public Sub Append(value As Int16, Optional information As String = "")
        Dim offset As String = String.Empty
        Dim type As String = value.GetType.ToString.Replace("System.", String.Empty)
        ' X4 on a signed Int16 prints its 16-bit two's complement, so -1 becomes "0xFFFF" rather
        ' than showing a minus sign. Int32 and Int64 below behave the same way with 8 and 16
        ' digits.
        Dim data As String = String.Format("0x{0:X4}", value)
        If String.IsNullOrEmpty(information) Then
            InternalAppend(offset, type, data)
        Else
            InternalAppend(offset, type, data, information)
        End If
    End Sub

    Public Sub Append(offset As Long, value As Int16, Optional information As String = "")
        Dim strOffset As String = String.Format("0x{0:X8}", offset)
        Dim type As String = value.GetType.ToString.Replace("System.", String.Empty)
        Dim data As String = String.Format("0x{0:X4}", value)
        If String.IsNullOrEmpty(information) Then
            InternalAppend(strOffset, type, data)
        Else
            InternalAppend(strOffset, type, data, information)
        End If
    End Sub

    Public Sub Append(value As UInt16, Optional information As String = "")
        Dim offset As String = String.Empty
        Dim type As String = value.GetType.ToString.Replace("System.", String.Empty)
        ' Unsigned values use the same widths as their signed counterparts, so UInt16 65535 and
        ' Int16 -1 print identically and only the type cell tells them apart.
        Dim data As String = String.Format("0x{0:X4}", value)
        If String.IsNullOrEmpty(information) Then
            InternalAppend(offset, type, data)
        Else
            InternalAppend(offset, type, data, information)
        End If
    End Sub

    Public Sub Append(offset As Long, value As UInt16, Optional information As String = "")
        Dim strOffset As String = String.Format("0x{0:X8}", offset)
        Dim type As String = value.GetType.ToString.Replace("System.", String.Empty)
        Dim data As String = String.Format("0x{0:X4}", value)
        If String.IsNullOrEmpty(information) Then
            InternalAppend(strOffset, type, data)
        Else
            InternalAppend(strOffset, type, data, information)
        End If
    End Sub

    Public Sub Append(value As Int32, Optional information As String = "")
        Dim offset As String = String.Empty
        Dim type As String = value.GetType.ToString.Replace("System.", String.Empty)
        Dim data As String = String.Format("0x{0:X8}", value)
        If String.IsNullOrEmpty(information) Then
            InternalAppend(offset, type, data)
        Else
            InternalAppend(offset, type, data, information)
        End If
    End Sub

    Public Sub Append(offset As Long, value As Int32, Optional information As String = "")
        Dim strOffset As String = String.Format("0x{0:X8}", offset)
        Dim type As String = value.GetType.ToString.Replace("System.", String.Empty)
        Dim data As String = String.Format("0x{0:X8}", value)
        If String.IsNullOrEmpty(information) Then
            InternalAppend(strOffset, type, data)
        Else
            InternalAppend(strOffset, type, data, information)
        End If
    End Sub

    Public Sub Append(value As UInt32, Optional information As String = "")
        Dim offset As String = String.Empty
        Dim type As String = value.GetType.ToString.Replace("System.", String.Empty)
        Dim data As String = String.Format("0x{0:X8}", value)
        If String.IsNullOrEmpty(information) Then
            InternalAppend(offset, type, data)
        Else
            InternalAppend(offset, type, data, information)
        End If
    End Sub

    Public Sub Append(offset As Long, value As UInt32, Optional information As String = "")
        Dim strOffset As String = String.Format("0x{0:X8}", offset)
        Dim type As String = value.GetType.ToString.Replace("System.", String.Empty)
        Dim data As String = String.Format("0x{0:X8}", value)
        If String.IsNullOrEmpty(information) Then
            InternalAppend(strOffset, type, data)
        Else
            InternalAppend(strOffset, type, data, information)
        End If
    End Sub

    Public Sub Append(value As Int64, Optional information As String = "")
        Dim offset As String = String.Empty
        Dim type As String = value.GetType.ToString.Replace("System.", String.Empty)
        ' Sixteen digits cover a full 64-bit value, so with the "0x" prefix the data is 18
        ' characters.
        Dim data As String = String.Format("0x{0:X16}", value)
        If String.IsNullOrEmpty(information) Then
            InternalAppend(offset, type, data)
        Else
            InternalAppend(offset, type, data, information)
        End If
    End Sub

    Public Sub Append(offset As Long, value As Int64, Optional information As String = "")
        Dim strOffset As String = String.Format("0x{0:X8}", offset)
        Dim type As String = value.GetType.ToString.Replace("System.", String.Empty)
        Dim data As String = String.Format("0x{0:X16}", value)
        If String.IsNullOrEmpty(information) Then
            InternalAppend(strOffset, type, data)
        Else
            InternalAppend(strOffset, type, data, information)
        End If
    End Sub

    Public Sub Append(value As UInt64, Optional information As String = "")
        Dim offset As String = String.Empty
        Dim type As String = value.GetType.ToString.Replace("System.", String.Empty)
        Dim data As String = String.Format("0x{0:X16}", value)
        If String.IsNullOrEmpty(information) Then
            InternalAppend(offset, type, data)
        Else
            InternalAppend(offset, type, data, information)
        End If
    End Sub

    Public Sub Append(offset As Long, value As UInt64, Optional information As String = "")
        Dim strOffset As String = String.Format("0x{0:X8}", offset)
        Dim type As String = value.GetType.ToString.Replace("System.", String.Empty)
        Dim data As String = String.Format("0x{0:X16}", value)
        If String.IsNullOrEmpty(information) Then
            InternalAppend(strOffset, type, data)
        Else
            InternalAppend(strOffset, type, data, information)
        End If
    End Sub

    Public Sub Append(value As Guid, Optional information As String = "")
        Dim offset As String = String.Empty
        Dim type As String = value.GetType.ToString.Replace("System.", String.Empty)
        ' Guid.ToString gives the hyphenated 36-character form, upper-cased here to match the hex
        ' style of the other rows.
        Dim data As String = value.ToString.ToUpperInvariant
        If String.IsNullOrEmpty(information) Then
            InternalAppend(offset, type, data)
        Else
            InternalAppend(offset, type, data, information)
        End If
    End Sub

    Public Sub Append(offset As Long, value As Guid, Optional information As String = "")
        Dim strOffset As String = String.Format("0x{0:X8}", offset)
        Dim type As String = value.GetType.ToString.Replace("System.", String.Empty)
        Dim data As String = value.ToString.ToUpperInvariant
        If String.IsNullOrEmpty(information) Then
            InternalAppend(strOffset, type, data)
        Else
            InternalAppend(strOffset, type, data, information)
        End If
    End Sub

    ''' <summary>
    ''' Shows an integer flag both raw and interpreted. CBool maps zero to False and any other value
    ''' to True, so 2 becomes "0x00000002 (True)". The type cell is fixed to "Boolean" because the
    ''' parameter's own type is Int32.
    ''' </summary>
    Public Sub AppendBoolean(value As Int32, Optional information As String = "")
        Dim offset As String = String.Empty
        Dim type As String = "Boolean"
        Dim data As String = String.Format("0x{0:X8} ({1})", value, CBool(value).ToString)
        If String.IsNullOrEmpty(information) Then
            InternalAppend(offset, type, data)
        Else
            InternalAppend(offset, type, data, information)
        End If
    End Sub

    ''' <summary>
    ''' Unsigned variant of the same rendering, where every nonzero value counts as True.
    ''' </summary>
    Public Sub AppendBoolean(value As UInt32, Optional information As String = "")
        Dim offset As String = String.Empty
        Dim type As String = "Boolean"
        Dim data As String = String.Format("0x{0:X8} ({1})", value, CBool(value).ToString)
        If String.IsNullOrEmpty(information) Then
            InternalAppend(offset, type, data)
        Else
            InternalAppend(offset, type, data, information)
        End If
    End Sub

    ''' <summary>
    ''' Only the offset form exists for a real Boolean, and its data is the plain "True" or "False"
    ''' text.
    ''' </summary>
    Public Sub Append(offset As Long, value As Boolean, Optional information As String = "")
        Dim strOffset As String = String.Format("0x{0:X8}", offset)
        Dim type As String = value.GetType.ToString.Replace("System.", String.Empty)
        Dim data As String = value.ToString
        If String.IsNullOrEmpty(information) Then
            InternalAppend(strOffset, type, data)
        Else
            InternalAppend(strOffset, type, data, information)
        End If
    End Sub

    ''' <summary>
    ''' The Guid(Byte()) constructor needs exactly 16 bytes and throws otherwise. It reads the first
    ''' three groups little-endian, so the printed text does not list the buffer bytes in order.
    ''' </summary>
    Public Sub AppendGuid(buffer As Byte(), information As String)
        Dim guid As New Guid(buffer)
        ' This row starts with the type cell and has no offset cell, so its columns do not line up
        ' with rows written through InternalAppend.
        oTextBuilder.Append("Guid".PadRight(10)).Append("0x" & guid.ToString & " ".PadRight(5)).AppendLine(information)
    End Sub

    ''' <summary>
    ''' Records the reader's current stream position without moving it, as a blank line followed by
    ''' the position in hex and decimal. For example, 512 gives "0x00000200" and "512". Reading
    ''' Position throws on a stream that does not support seeking.
    ''' </summary>
    Public Sub Offset(br As IO.BinaryReader)
        Dim position As Long = br.BaseStream.Position
        oTextBuilder.AppendLine()
        oTextBuilder.Append("Offset".PadRight(10)).Append(String.Format("0x{0:X8}", position).PadRight(11)).Append(position.ToString.PadRight(10)).AppendLine()
    End Sub

    ''' <summary>
    ''' The captions use the same 13, 10 and 43 widths as InternalAppend so the rows line up beneath
    ''' them. Changing one width means changing both.
    ''' </summary>
    Private Sub InternalCreateHeader()
        oTextBuilder.Append("Offset".PadRight(13))
        oTextBuilder.Append("Type".PadRight(10))
        oTextBuilder.Append("Data".PadRight(43))
        oTextBuilder.AppendLine("Information")
    End Sub

    ''' <summary>
    ''' Pads rather than truncates, so an over-long cell shifts the rest of its row but never loses
    ''' text.
    ''' </summary>
    Private Sub InternalAppend(offset As String, type As String, data As String)
        oTextBuilder.Append(offset.PadRight(13))
        oTextBuilder.Append(type.PadRight(10))
        oTextBuilder.AppendLine(data.PadRight(43))
    End Sub

    ''' <summary>
    ''' The information text is not padded and runs to the end of the line.
    ''' </summary>
    Private Sub InternalAppend(offset As String, type As String, data As String, information As String)
        oTextBuilder.Append(offset.PadRight(13))
        oTextBuilder.Append(type.PadRight(10))
        oTextBuilder.Append(data.PadRight(43))
        oTextBuilder.AppendLine(information)
    End Sub

End Class
