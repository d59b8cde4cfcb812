' Reads a URI fragment from a fixed offset in the reader's stream. ReadFrom seeks to the offset
' given to the constructor, skips four 16-bit values and reads the string with
' ReadNullTerminatedUnicodeString into Fragment, which stays empty until then.
Imports System.IO
Imports ValteRix.Extensions

Namespace Shell
	Public Class ExtraUriData
		Implements [IBinaryReadable]

		Private ReadOnly _offset As Int64
		Private _fragment As String


		Public Sub New(offset As Int64)
			_fragment = [String].Empty
			_offset = offset
		End Sub


		Public ReadOnly Property Fragment As String
			Get
				Return _fragment
			End Get
		End Property


		Public Sub ReadFrom(reader As BinaryReader) Implements [IBinaryReadable].ReadFrom
			ReadExtraUriData(reader, _offset)
		End Sub

		Public Overrides Function ToString() As String
			Return _fragment
		End Function


		Private Sub ReadExtraUriData(reader As BinaryReader, offset As Int64)
			If reader Is Nothing Then
				Throw New ArgumentNullException("value.")
			End If

			' An offset equal to the stream length passes this check, but the reads that follow
			' then throw; the Catch rethrows, so every exception reaches the caller.
			If offset < 0 OrElse offset > reader.BaseStream.Length Then
				Throw New ArgumentOutOfRangeException("offset")
			End If

			Try
				reader.BaseStream.Seek(offset, SeekOrigin.Begin)

				' The four WORDs before the string are read and discarded.
				reader.ReadInt16()
				reader.ReadInt16()
				reader.ReadInt16()
				reader.ReadInt16()

				_fragment = reader.ReadNullTerminatedUnicodeString()
			Catch ex As Exception
				Throw
			End Try
		End Sub

	End Class
End Namespace
