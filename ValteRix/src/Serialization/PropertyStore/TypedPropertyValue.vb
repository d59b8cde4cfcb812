' Decodes one typed property value: a 16-bit variant type, a 16-bit padding WORD that must be
' zero, and then data that depends on the type. The private Read helpers consume that data,
' padding strings, blobs and small integers out to 4-byte boundaries. TryRead stores the type in
' Type and the decoded object in Value. It returns False on nonzero padding, an invalid VT_BOOL or
' any exception while reading, and True otherwise. Byte strings use the Encoding chosen from the
' code page passed to the constructor, while wide strings are read as UTF-16.
Imports System.IO
Imports System.Text
Imports ValteRix.Extensions

Namespace Serialization.PropertyStore
	' http://msdn.microsoft.com/en-gb/library/windows/desktop/dd942557%28v=vs.85%29.aspx
	Public Class TypedPropertyValue
		Implements [IBinaryTryReadable]

		''' <summary>
		''' Encoding for VT_LPSTR and VT_BSTR text, picked from the code page once per instance;
		''' wide strings never use it.
		''' </summary>
		Private _encoding As Encoding

		''' <summary>
		''' Set from the first WORD before the padding check, so it keeps the read type even when
		''' TryRead then returns False.
		''' </summary>
		Private _type As VarEnum

		''' <summary>
		''' Holds the boxed result, whose runtime type follows the case taken: for example Int16 for
		''' VT_I2, Boolean for VT_BOOL and a String array for a vector of wide strings.
		''' </summary>
		Private _value As Object

		Public Sub New(codepage As Int32)
			_encoding = GetCodePageEncoding(codepage)
		End Sub

		Public ReadOnly Property [Type] As VarEnum
			Get
				Return _type
			End Get
		End Property

		Public ReadOnly Property Value As Object
			Get
				Return _value
			End Get
		End Property

		Public Function TryRead(br As BinaryReader) As Boolean Implements [IBinaryTryReadable].TryRead
			Try
				_type = CType(br.ReadUInt16(), VarEnum)
				' The WORD after the type is padding, and any nonzero value rejects the whole
				' value.
				If br.ReadUInt16() <> Nothing Then
					Return (False)
				End If

				Select Case Me.Type
					Case VarEnum.VT_EMPTY
						_value = Nothing
					Case VarEnum.VT_NULL
						_value = Nothing
					Case VarEnum.VT_I2
						_value = br.ReadInt16()
						' Two-byte values are padded out to four bytes, and that padding must be
						' zero.
						If br.ReadInt16() <> Nothing Then
							Return (False)
						End If
					Case VarEnum.VT_I4, VarEnum.VT_INT
						_value = br.ReadInt32()
					Case VarEnum.VT_R4
						_value = br.ReadSingle()
					Case VarEnum.VT_R8
						_value = br.ReadDouble()
					Case VarEnum.VT_CY
						' VT_CY is a 64-bit integer scaled by 10,000, so a stored 12345 becomes
						' 1.2345.
						_value = Decimal.FromOACurrency(br.ReadInt64())
					Case VarEnum.VT_DATE
						' OLE Automation date.
						_value = DateTime.FromOADate(br.ReadDouble())
					Case VarEnum.VT_BSTR
						_value = ReadVtBString(br)
					Case VarEnum.VT_ERROR
						_value = br.ReadUInt32()
					Case VarEnum.VT_BOOL
						Dim boolVal As Int16 = br.ReadInt16()
						Dim reserved As Int16 = br.ReadInt16()
						' Only -1 (true) and 0 (false) are accepted; any other WORD returns False
						' before Value is set.
						If boolVal <> -1 AndAlso boolVal <> 0 Then
							Return (False)
						End If

						If reserved <> Nothing Then
							Return False
						End If

						_value = (boolVal <> 0)
					Case VarEnum.VT_DECIMAL
						' DECIMAL: reserved WORD, scale, sign, Hi32, then Lo64 as its low and high DWORDs.
						br.ReadUInt16()
						Dim scale As Byte = br.ReadByte()
						Dim sign As Byte = br.ReadByte()
						Dim hi32 As Int32 = br.ReadInt32()
						' New Decimal takes the low, middle and high 32 bits, so these two reads
						' supply the low and then the high half of Lo64. A scale above 28 makes
						' the constructor throw, and the Catch turns that into False.
						_value = New Decimal(br.ReadInt32(), br.ReadInt32(), hi32, sign <> 0, scale)
					Case VarEnum.VT_I1
						_value = br.ReadSByte()
						' Byte-sized values carry three padding bytes, and TryRead returns False
						' if ContainsOnlyNullBytes rejects them.
						If Not br.ReadBytes(3).ContainsOnlyNullBytes() Then
							Return (False)
						End If
					Case VarEnum.VT_UI1
						_value = br.ReadByte()
						If Not br.ReadBytes(3).ContainsOnlyNullBytes() Then
							Return (False)
						End If
					Case VarEnum.VT_UI2
						_value = br.ReadUInt16()
						If br.ReadInt16() <> Nothing Then
							Return (False)
						End If
					Case VarEnum.VT_UI4, VarEnum.VT_UINT
						_value = br.ReadUInt32()
					Case VarEnum.VT_I8
						_value = br.ReadInt64()
					Case VarEnum.VT_UI8
						_value = br.ReadUInt64()
					Case VarEnum.VT_LPSTR
						_value = ReadVtString(br)
					Case VarEnum.VT_LPWSTR
						_value = ReadVtUnicodeString(br)
					Case VarEnum.VT_FILETIME
						_value = ReadVtFileTime(br)
					Case VarEnum.VT_BLOB, VarEnum.VT_BLOB_OBJECT
						_value = ReadVtBlob(br)
					Case VarEnum.VT_STREAM
						_value = ReadVtStream(br)
					Case VarEnum.VT_CF
						_value = ReadVtClipboardFormat(br)
					Case VarEnum.VT_CLSID
						' Near the end of the stream ReadBytes returns fewer than 16 bytes, the
						' Guid constructor then throws, and TryRead returns False.
						_value = New Guid(br.ReadBytes(16))
					Case VarEnum.VT_VECTOR Or VarEnum.VT_LPWSTR
						_value = ReadVtUnicodeStringVector(br)
					' These types, like Case Else, read no value bytes and go straight on to
					' Return True.
					Case VarEnum.VT_DISPATCH
					Case VarEnum.VT_VARIANT
					Case VarEnum.VT_UNKNOWN
					Case VarEnum.VT_UNUSED
					Case VarEnum.VT_VOID
					Case VarEnum.VT_HRESULT
					Case VarEnum.VT_PTR
					Case VarEnum.VT_SAFEARRAY
					Case VarEnum.VT_CARRAY
					Case VarEnum.VT_USERDEFINED
					Case VarEnum.VT_STORAGE
					Case VarEnum.VT_STREAMED_OBJECT
					Case VarEnum.VT_STORED_OBJECT
					Case VarEnum.VT_VERSIONED_STREAM
					Case VarEnum.VT_VECTOR Or VarEnum.VT_I2
					Case VarEnum.VT_VECTOR Or VarEnum.VT_I4
					Case VarEnum.VT_VECTOR Or VarEnum.VT_R4
					Case VarEnum.VT_VECTOR Or VarEnum.VT_R8
					Case VarEnum.VT_VECTOR Or VarEnum.VT_CY
					Case VarEnum.VT_VECTOR Or VarEnum.VT_DATE
					Case VarEnum.VT_VECTOR Or VarEnum.VT_BSTR
					Case VarEnum.VT_VECTOR Or VarEnum.VT_DISPATCH
					Case VarEnum.VT_VECTOR Or VarEnum.VT_ERROR
					Case VarEnum.VT_VECTOR Or VarEnum.VT_BOOL
					Case VarEnum.VT_VECTOR Or VarEnum.VT_VARIANT
					Case VarEnum.VT_VECTOR Or VarEnum.VT_UNKNOWN
					Case VarEnum.VT_VECTOR Or VarEnum.VT_DECIMAL
					Case VarEnum.VT_VECTOR Or VarEnum.VT_UNUSED
					Case VarEnum.VT_VECTOR Or VarEnum.VT_I1
					Case VarEnum.VT_VECTOR Or VarEnum.VT_UI1
					Case VarEnum.VT_VECTOR Or VarEnum.VT_UI2
					Case VarEnum.VT_VECTOR Or VarEnum.VT_UI4
					Case VarEnum.VT_VECTOR Or VarEnum.VT_I8
					Case VarEnum.VT_VECTOR Or VarEnum.VT_UI8
					Case VarEnum.VT_VECTOR Or VarEnum.VT_INT
					Case VarEnum.VT_VECTOR Or VarEnum.VT_UINT
					Case VarEnum.VT_VECTOR Or VarEnum.VT_VOID
					Case VarEnum.VT_VECTOR Or VarEnum.VT_HRESULT
					Case VarEnum.VT_VECTOR Or VarEnum.VT_PTR
					Case VarEnum.VT_VECTOR Or VarEnum.VT_SAFEARRAY
					Case VarEnum.VT_VECTOR Or VarEnum.VT_CARRAY
					Case VarEnum.VT_VECTOR Or VarEnum.VT_USERDEFINED
					Case VarEnum.VT_VECTOR Or VarEnum.VT_LPSTR
					Case VarEnum.VT_VECTOR Or VarEnum.VT_FILETIME
					Case VarEnum.VT_VECTOR Or VarEnum.VT_CF
					Case VarEnum.VT_VECTOR Or VarEnum.VT_CLSID
					Case VarEnum.VT_ARRAY Or VarEnum.VT_I2
					Case VarEnum.VT_ARRAY Or VarEnum.VT_I4
					Case VarEnum.VT_ARRAY Or VarEnum.VT_R4
					Case VarEnum.VT_ARRAY Or VarEnum.VT_R8
					Case VarEnum.VT_ARRAY Or VarEnum.VT_CY
					Case VarEnum.VT_ARRAY Or VarEnum.VT_DATE
					Case VarEnum.VT_ARRAY Or VarEnum.VT_BSTR
					Case VarEnum.VT_ARRAY Or VarEnum.VT_DISPATCH
					Case VarEnum.VT_ARRAY Or VarEnum.VT_ERROR
					Case VarEnum.VT_ARRAY Or VarEnum.VT_BOOL
					Case VarEnum.VT_ARRAY Or VarEnum.VT_VARIANT
					Case VarEnum.VT_ARRAY Or VarEnum.VT_UNKNOWN
					Case VarEnum.VT_ARRAY Or VarEnum.VT_DECIMAL
					Case VarEnum.VT_ARRAY Or VarEnum.VT_UNUSED
					Case VarEnum.VT_ARRAY Or VarEnum.VT_I1
					Case VarEnum.VT_ARRAY Or VarEnum.VT_UI1
					Case VarEnum.VT_ARRAY Or VarEnum.VT_UI2
					Case VarEnum.VT_ARRAY Or VarEnum.VT_UI4
					Case VarEnum.VT_ARRAY Or VarEnum.VT_I8
					Case VarEnum.VT_ARRAY Or VarEnum.VT_UI8
					Case VarEnum.VT_ARRAY Or VarEnum.VT_INT
					Case VarEnum.VT_ARRAY Or VarEnum.VT_UINT
					Case Else
				End Select

				Return True
			Catch
				Return False
			End Try
		End Function


		Private Function ReadVtStream(br As BinaryReader) As VtStream
			Dim s As VtStream

			s = New VtStream
			' A failed VtStream read yields Nothing rather than a partly filled object.
			If s.TryRead(br) Then
				Return s
			End If

			Return Nothing
		End Function

		''' <summary>
		''' bytesPerChar is the byte count of "a" in the code page, so the character count becomes bytes.
		''' For example, 5 characters at one byte each read 8 bytes after alignment.
		''' </summary>
		Private Function ReadVtBString(br As BinaryReader) As [String]
			Dim length As Int32
			Dim bytesPerChar As Int32 = _encoding.GetByteCount("a")
			Dim bytes As Byte()

			length = br.ReadInt32()

			' Length counts characters, so it is multiplied by bytesPerChar and rounded up to four
			' bytes to take in the padding as well.
			bytes = br.ReadBytes(Get4ByteAlignedValue(length * bytesPerChar))

			' Trim strips NUL characters from both ends, which drops the terminator and any
			' padding.
			Return _encoding.GetString(bytes).Trim(Convert.ToChar(0))
		End Function

		Private Function ReadVtUnicodeStringVector(reader As BinaryReader) As [String]()
			Dim count As UInt32
			Dim strings As New List(Of String)()

			count = reader.ReadUInt32()

			' A count of zero returns Nothing, not an empty array.
			If count = Nothing Then
				Return Nothing
			End If

			Dim i As Int64
			For i = 0 To count - 1
				' Each element goes through ReadVtUnicodeString, so every string is padded to four
				' bytes on its own.
				strings.Add(ReadVtUnicodeString(reader))
			Next

			Return strings.ToArray()
		End Function


		''' <summary>
		''' Rounds up to the next multiple of four: 5 gives 5 + (4 - 1) Mod 4 = 8, 8 gives 8 + 4 Mod
		''' 4 = 8, and 0 stays 0.
		''' </summary>
		Public Shared Function Get4ByteAlignedValue(value As Int32) As Int32
			Return value + (4 - value Mod 4) Mod 4
		End Function

		Private Function ReadVtClipboardFormat(reader As BinaryReader) As Byte()
			Dim count As Int32
			Dim padding As Int32
			Dim data As Byte()

			count = reader.ReadInt32()
			' The DWORD after the byte count is read and discarded, and only the data bytes are
			' returned.
			reader.ReadInt32()
			' Padding is the gap to the next 4-byte boundary; for example, a count of 6 skips 8 -
			' 6 = 2 bytes after the data.
			padding = Get4ByteAlignedValue(count) - count

			data = reader.ReadBytes(count)
			reader.Skip(padding)

			Return data
		End Function

		Private Function ReadVtBlob(reader As BinaryReader) As Byte()
			Dim count As Int32
			Dim padding As Int32
			Dim data As Byte()

			count = reader.ReadInt32()
			' Same layout as the clipboard value but without the extra DWORD: byte count, data,
			' then padding to four bytes.
			padding = Get4ByteAlignedValue(count) - count

			data = reader.ReadBytes(count)
			reader.Skip(padding)

			Return data
		End Function

		Private Function ReadVtString(reader As BinaryReader) As String
			Dim length As Int32
			Dim bytesPerChar As Int32 = _encoding.GetByteCount("a")
			Dim bytes As Byte()

			length = (reader.ReadInt32())

			bytes = reader.ReadBytes(Get4ByteAlignedValue(length * bytesPerChar))

			Return _encoding.GetString(bytes).Trim(Convert.ToChar(0))
		End Function

		' 1 x DWORD   -  Character count of the string.
		' n*2 x BYTE  -  Unicode string, padded to a 4-byte boundary.
		Private Function ReadVtUnicodeString(reader As BinaryReader) As String
			Dim length As Int32
			' UTF-16 encodes "a" in two bytes, so a length of 3 characters reads
			' Get4ByteAlignedValue(6) = 8 bytes.
			Dim bytesPerChar As Int32 = System.Text.Encoding.Unicode.GetByteCount("a")
			Dim bytes As Byte()

			length = (reader.ReadInt32())

			bytes = reader.ReadBytes(Get4ByteAlignedValue(length * bytesPerChar))

			Return System.Text.Encoding.Unicode.GetString(bytes).Trim(Convert.ToChar(0))
		End Function

		Private Function ReadVtFileTime(reader As BinaryReader) As DateTime
			' The 64-bit FILETIME is passed to DateConverter.FromFiletime unchanged.
			Return DateConverter.FromFiletime(reader.ReadInt64())
		End Function

	End Class


End Namespace
