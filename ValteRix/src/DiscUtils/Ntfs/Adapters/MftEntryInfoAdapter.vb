' Wraps one MasterFileTableEntry and, once at construction, sorts its attributes by type so
' callers can reach them without scanning. Every file name attribute is collected into a list,
' while the object id and standard information attributes each fill a single slot. Other attribute
' types are ignored, and the properties only read the state Initialize built.
Imports System.Collections.Generic

Namespace DiscUtils.Ntfs.Adapters
Public Class MftEntryInfoAdapter

#Region "Fields"

    Private ReadOnly _fileNameAttributes As List(Of FileNameAttribute) = New List(Of FileNameAttribute)()
    Private _entry As MasterFileTableEntry
    Private _objectIdAttribute As ObjectIdAttribute
    Private _standardInfoAttribute As StandardInformationAttribute

#End Region

#Region "Properties"

    Public ReadOnly Property Entry As MasterFileTableEntry
        Get
            Return _entry
        End Get
    End Property

    ''' <summary>
    ''' Returns the last file name attribute in the entry's attribute order, or Nothing when the
    ''' entry had none.
    ''' </summary>
    Public ReadOnly Property FileNameAttribute As FileNameAttribute
        Get
            If _fileNameAttributes.Count > 0 Then
                Return Me._fileNameAttributes(_fileNameAttributes.Count - 1)
            End If

            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Returns the live internal list, not a copy, so a caller's changes also show through
    ''' FileNameAttribute.
    ''' </summary>
    Public ReadOnly Property FileNameAttributes As List(Of FileNameAttribute)
        Get
            Return Me._fileNameAttributes
        End Get
    End Property

    Public ReadOnly Property ObjectIdAttribute As ObjectIdAttribute
        Get
            Return _objectIdAttribute
        End Get
    End Property

    Public ReadOnly Property StandardInformationAttribute As StandardInformationAttribute
        Get
            Return Me._standardInfoAttribute
        End Get
    End Property

#End Region

#Region "Constructors"

    Public Sub New(ByVal mft As MasterFileTableEntry)
        Me.Initialize(mft)
    End Sub

#End Region

#Region "Methods Private"

    Private Sub Initialize(ByVal mft As MasterFileTableEntry)
        Me._entry = mft
        For Each attrib As GenericAttribute In mft.Attributes
            Select Case attrib.AttributeType
                Case AttributeType.FileName
                    Me._fileNameAttributes.Add(DirectCast(attrib, FileNameAttribute))
                ' When the entry holds several attributes of this type, the last one seen wins.
                ' DirectCast throws InvalidCastException if the object is not of the expected
                ' class.
                Case AttributeType.ObjectId
                    Me._objectIdAttribute = DirectCast(attrib, ObjectIdAttribute)
                Case AttributeType.StandardInformation
                    Me._standardInfoAttribute = DirectCast(attrib, StandardInformationAttribute)
            End Select
        Next
    End Sub

#End Region

End Class
End Namespace
