Imports System.IO

Namespace Serialization.PropertyStore
	''' <summary>
	''' A read-only stream over a window of another stream.
	''' </summary>
	Public Class SubStream
		Inherits Stream

		''' <summary>
		''' The wrapped stream is not owned here. Read sets its Position on every call, so any other
		''' code using the same base stream finds its position moved after a read.
		''' </summary>
		Private ReadOnly _baseStream As Stream
		''' <summary>
		''' Start of the window in the base stream; Read adds _position to it to find where to read.
		''' </summary>
		Private ReadOnly _offset As Int64
		Private ReadOnly _length As Int64
		''' <summary>
		''' Position inside the window. The setter and Seek accept any value. Read clamps at the
		''' window end, so a position at or past _length reads 0 bytes.
		''' </summary>
		Private _position As Int64

		Public Sub New(baseStream As Stream, offset As Int64, length As Int64)
			_baseStream = baseStream
			_offset = offset
			_length = length
		End Sub

		Public Overrides ReadOnly Property CanRead As Boolean
			Get
				Return True
			End Get
		End Property

		Public Overrides ReadOnly Property CanSeek As Boolean
			Get
				Return True
			End Get
		End Property

		Public Overrides ReadOnly Property CanWrite As Boolean
			Get
				Return False
			End Get
		End Property

		Public Overrides ReadOnly Property Length As Int64
			Get
				Return _length
			End Get
		End Property

		Public Overrides Property Position As Int64
			Get
				Return _position
			End Get
			Set(value As Int64)
				_position = value
			End Set
		End Property

		''' <summary>
		''' Reads from the base stream at offset + position, never past the end of the window.
		''' </summary>
		Public Overrides Function Read(buffer() As Byte, offset As Int32, count As Int32) As Int32
			' Caps the request at the bytes left in the window, and Math.Max keeps it at 0 once
			' _position is past the end. For example, with length 10, position 8 and count 5, only
			' 2 bytes are read.
			count = CInt(Math.Max(0, Math.Min(count, _length - _position)))
			If count = 0 Then Return 0
			_baseStream.Position = _offset + _position
			Dim bytesRead As Int32 = _baseStream.Read(buffer, offset, count)
			' Advances by the bytes actually returned, which can be fewer than count.
			_position += bytesRead
			Return bytesRead
		End Function

		Public Overrides Function Seek(offset As Int64, origin As SeekOrigin) As Int64
			Select Case origin
				Case SeekOrigin.Begin
					_position = offset
				Case SeekOrigin.Current
					_position += offset
				Case SeekOrigin.End
					' Counts from the window length, not from the base stream's end: Seek(-4, End)
					' on a 10-byte window gives position 6.
					_position = _length + offset
			End Select
			Return _position
		End Function

		Public Overrides Sub Flush()
		End Sub

		Public Overrides Sub SetLength(value As Int64)
			Throw New NotSupportedException()
		End Sub

		Public Overrides Sub Write(buffer() As Byte, offset As Int32, count As Int32)
			Throw New NotSupportedException()
		End Sub

	End Class
End Namespace
