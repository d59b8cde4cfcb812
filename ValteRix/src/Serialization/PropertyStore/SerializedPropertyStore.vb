Imports System.IO

Namespace Serialization.PropertyStore
	''' <summary>
	''' Used to retrieve a property store from a stream.
	''' </summary>
	''' <remarks></remarks>
	Public Class SerializedPropertyStore

		Private ReadOnly _codePage As Int32

		Private ReadOnly _propertyStorage As List(Of SerializedPropertyStorage)

		Private _isError As Boolean

		Public Sub New(br As BinaryReader, codePage As Int32)
			_codePage = codePage
			_propertyStorage = New List(Of SerializedPropertyStorage)

			ReadPropertyStore(br)
		End Sub


		Public ReadOnly Property PropertyStorage As List(Of SerializedPropertyStorage)
			Get
				Return _propertyStorage
			End Get
		End Property

		Public ReadOnly Property IsError As Boolean
			Get
				Return _isError
			End Get
		End Property

		''' <remarks>
		''' Resources:
		''' http://msdn.microsoft.com/en-us/library/dd757799(v=VS.85).aspx#SerializedPropertyValue
		''' </remarks>
		Private Sub ReadPropertyStore(reader As BinaryReader)
			Dim length As UInt32

			Dim maxPos As Int64

			' 1 x DWORD     -   Size of the subsequent property storages.

			If Not ((reader.BaseStream.Length - 1 - reader.BaseStream.Position) >= 41) Then
				' Fewer than 42 bytes after the current position (Length - 1 - Position < 41)
				' flags an error before anything is read.
				_isError = True
				Exit Sub
			End If

			' Any exception ends the read: storages already added stay in the list and IsError
			' is set.
			Try
				length = reader.ReadUInt32()

				' Last byte of the store, counted after the size DWORD; e.g. position 4 and length
				' 100 give maxPos 103.
				maxPos = reader.BaseStream.Position + length - 1

				If length = 0 Then
					' Store length 0.
					Exit Sub
				End If

				Do
					Dim storage As SerializedPropertyStorage

					storage = New SerializedPropertyStorage(reader, _codePage)

					If storage.TerminatorFound Then
						Exit Do
					End If

					' Storages with no properties are dropped, so the list holds only non-empty
					' ones.
					If storage.Properties.Count > 0 Then
						_propertyStorage.Add(storage)
					End If

				Loop While reader.BaseStream.Position < maxPos
			Catch
				_isError = True
			End Try

		End Sub

	End Class

End Namespace
