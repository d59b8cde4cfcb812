' Reads a stream-valued property in three parts: a UTF-16 name and its byte count, then a byte
' count for the data. Both lengths are rounded up to four bytes. The data is not read into an
' array; it is exposed as a SubStream over the reader's base stream, starting at the current
' position.
Imports System.IO
Imports ValteRix.Extensions

Namespace Serialization.PropertyStore
	Public Class VtStream
		Implements [IBinaryTryReadable]

		Private _name As String
		Private _data As SubStream


		Public ReadOnly Property DataStream As SubStream
			Get
				Return _data
			End Get
		End Property

		Public ReadOnly Property Name As String
			Get
				Return _name
			End Get
		End Property


		Public Function TryRead(reader As BinaryReader) As Boolean Implements [IBinaryTryReadable].TryRead
			Dim nameLength As Int32
			Dim nameBytes As Byte()
			Dim streamLength As Int32

			Try
				' Size of the stream name, in bytes.
				nameLength = TypedPropertyValue.Get4ByteAlignedValue(reader.ReadInt32())
				' If the name length fails CanRead, TryRead returns False before any name bytes
				' are read.
				If Not (reader.CanRead(nameLength)) Then
					Return False
				End If

				' Unicode name of the stream.
				nameBytes = reader.ReadBytes(nameLength)
				_name = System.Text.Encoding.Unicode.GetString(nameBytes).Trim(Convert.ToChar(0))

				' Size of the stream data, in bytes.
				streamLength = TypedPropertyValue.Get4ByteAlignedValue(reader.ReadInt32())
				' If the data length fails CanRead, DataStream stays Nothing and TryRead still
				' returns True.
				If reader.CanRead(streamLength) Then
					_data = New SubStream(reader.BaseStream, reader.BaseStream.Position, streamLength)
				End If

			Catch
				Return (False)
			End Try
			Return (True)
		End Function

	End Class
End Namespace
