Imports System.IO

Namespace Serialization.PropertyStore
	''' <summary>
	''' One property storage of a serialized property store: a format ID and its list of values.
	''' </summary>
	''' <remarks>
	''' 1 x DWORD     -   Size of the storage, in bytes. Includes the Size field; 0 ends the store.
	''' 1 x DWORD     -   Version, "1SPS" (0x53505331).
	''' 1 x GUID      -   Format ID; D5CDD505-2E9C-101B-9397-08002B2CF9AE keys the values by name.
	''' n x SerializedPropertyValue, ended by a value whose size is 0.
	''' </remarks>
	Public Class SerializedPropertyStorage

		Private Const Version As UInt32 = &H53505331UI

		Private Shared ReadOnly NamedFormatId As New Guid("D5CDD505-2E9C-101B-9397-08002B2CF9AE")

		Private ReadOnly _properties As New List(Of SerializedPropertyValue)

		Private _isTerminator As Boolean

		''' <summary>
		''' Ends by seeking to start + size, since the value terminator leaves the reader at its own
		''' start.
		''' </summary>
		Public Sub New(reader As BinaryReader, codePage As Int32)
			Dim startPos As Int64 = reader.BaseStream.Position
			Dim size As UInt32 = reader.ReadUInt32()
			If size = 0 Then
				_isTerminator = True
				Exit Sub
			End If

			If reader.ReadUInt32() <> Version Then
				Throw New InvalidDataException("Property storage version is not 1SPS.")
			End If

			Dim keyType As PropertyKeyType = If(New Guid(reader.ReadBytes(16)) = NamedFormatId, PropertyKeyType.String, PropertyKeyType.Numeric)

			Do
				Dim value As New SerializedPropertyValue(keyType, codePage)
				If Not value.TryRead(reader) OrElse value.TerminatorFound Then
					Exit Do
				End If
				_properties.Add(value)
			Loop

			reader.BaseStream.Seek(startPos + size, SeekOrigin.Begin)
		End Sub

		Public ReadOnly Property TerminatorFound As Boolean
			Get
				Return _isTerminator
			End Get
		End Property

		Public ReadOnly Property Properties As List(Of SerializedPropertyValue)
			Get
				Return _properties
			End Get
		End Property

	End Class
End Namespace
