' Parses an attribute record's content into an AttributeList when constructed, and exposes its
' records as AttributeListEntry wrappers.
Imports System.Collections.Generic

Namespace DiscUtils.Ntfs
Public NotInheritable Class AttributeListAttribute
    Inherits GenericAttribute

#Region "Fields"

    Private ReadOnly _attributeList As AttributeList

#End Region

#Region "Properties"

    ''' <summary>
    ''' Builds a fresh list on every call, so adding or removing items in the returned collection
    ''' leaves the parsed list unchanged.
    ''' </summary>
    Public ReadOnly Property Entries As ICollection(Of AttributeListEntry)
        Get
            Dim result As List(Of AttributeListEntry) = New List(Of AttributeListEntry)()
            For Each rec As AttributeListRecord In Me._attributeList
                result.Add(New AttributeListEntry(rec))
            Next
            Return result
        End Get
    End Property

#End Region

#Region "Constructors"

    Public Sub New(ByVal record As AttributeRecord)
        MyBase.New(record)
        ' The full content is read into memory and parsed from offset zero, and the byte count
        ' ReadFrom returns is not used.
        Dim buffer() As Byte = Utilities.ReadAll(Me.Content)

        Me._attributeList = New AttributeList()
        Me._attributeList.ReadFrom(buffer, 0)
    End Sub

#End Region

End Class
End Namespace
