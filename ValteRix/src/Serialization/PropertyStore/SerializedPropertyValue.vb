Imports System.IO
Imports System.Text

Namespace Serialization.PropertyStore
	''' <remarks>
	''' Resources:
	''' http://msdn.microsoft.com/en-us/library/dd757799(v=VS.85).aspx
	''' 
	''' 1 x DWORD     -   Size of the serialized property value, in bytes. Includes the Size field.
	'''
	''' Value is given as numeric identifier:
	''' 1 x DWORD     -   Property identifier (PROPID) of the property.
	''' 1 x BYTE      -   Reserved, set to 0.
	''' 
	''' Value is given as string name:
	''' 1 x DWORD     -   Byte count of the name, including the NULL terminator.
	''' 1 x BYTE      -   Reserved, set to 0.
	''' n x wchar_t   -   Null-terminated Unicode string that contains the name of the property.
	''' 
	''' 1 x TYPED_PROPVARIANT    -   Variant of the property value data.
	''' </remarks>
	Public Class SerializedPropertyValue
		Implements [IBinaryTryReadable]

		Private ReadOnly _codePage As Int32
		Private ReadOnly _keyType As PropertyKeyType

		Private _id As UInt32
		Private _name As String
		Private _startPos As Int64
		Private _isTerminator As Boolean
		Private _typedProperty As TypedPropertyValue

		Private _size As UInt32

		Public Sub New(keyType As PropertyKeyType, codePage As Int32)
			_keyType = keyType
			_codePage = codePage
		End Sub

		' ID
		Public ReadOnly Property Id As UInt32
			Get
				Return _id
			End Get
		End Property

		Public ReadOnly Property KeyType As PropertyKeyType
			Get
				Return _keyType
			End Get
		End Property

		Public ReadOnly Property Name As String
			Get
				Return _name
			End Get
		End Property

		Public ReadOnly Property TerminatorFound As Boolean
			Get
				Return _isTerminator
			End Get
		End Property

		Public ReadOnly Property TypedProperty As TypedPropertyValue
			Get
				Return _typedProperty
			End Get
		End Property

		''' <summary>
		''' The start position is kept so the Finally blocks can seek to start + size however the
		''' read ends.
		''' </summary>
		Public Function TryRead(reader As BinaryReader) As Boolean Implements [IBinaryTryReadable].TryRead
			_startPos = reader.BaseStream.Position
			If _keyType = PropertyKeyType.Numeric Then
				Return TryReadKeyTypeNumeric(reader)
			End If
			Return TryReadKeyTypeString(reader)
		End Function

		Public Overrides Function ToString() As String
			If _keyType = PropertyKeyType.Numeric Then
				Return String.Format("{0}, {1} ({2})", Id, TypedProperty?.Value, TypedProperty?.Type)
			End If
			Return String.Format("{0}, {1} ({2})", Name, TypedProperty?.Value, TypedProperty?.Type)
		End Function


		''' <summary>
		''' Layout: size DWORD, PROPID DWORD, reserved byte, typed value.
		''' </summary>
		Private Function TryReadKeyTypeNumeric(reader As BinaryReader) As Boolean
			Try

				_size = reader.ReadUInt32()
				' Nothing on a UInt32 is zero. A zero size marks the end of the value list, and
				' nothing further is read.
				If _size = Nothing Then
					_isTerminator = True
					Return True
				End If

				_id = reader.ReadUInt32()

				' A non-zero reserved byte fails the value.
				If reader.ReadByte() <> Nothing Then
					Return False
				End If

				_typedProperty = New TypedPropertyValue(_codePage)
				' The typed value's own length does not decide where the reader ends up, since
				' Finally seeks by size.
				Return _typedProperty.TryRead(reader)
			Catch
				Return False
			Finally
				' Size is inclusive of the size field.
				reader.BaseStream.Seek(_startPos + _size, SeekOrigin.Begin)
			End Try
		End Function

		Private Function TryReadKeyTypeString(reader As BinaryReader) As Boolean
			Try

				_size = reader.ReadUInt32()
				If _size = Nothing Then
					_isTerminator = True
					Return True
				End If


				' Byte count of the UTF-16 name, including its terminator. Trim removes NUL
				' characters from both ends of the name.
				Dim nameLength As Int32 = reader.ReadInt32()

				' Reserved
				If Not (reader.ReadByte()) = Nothing Then
					Return False
				End If

				Dim bytes As Byte() = reader.ReadBytes(nameLength)
				_name = System.Text.Encoding.Unicode.GetString(bytes).Trim(Convert.ToChar(0))

				_typedProperty = New TypedPropertyValue(_codePage)
				Return (_typedProperty.TryRead(reader))
			Catch
				Return False
			Finally
				' Size is inclusive of the size field.
				reader.BaseStream.Seek(_startPos + _size, SeekOrigin.Begin)
			End Try
		End Function

	End Class
End Namespace
