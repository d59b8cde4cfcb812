' Read-only contract for one directory entry: name, class ID, color flag, timestamps, child and
' sibling links by integer ID, plus start sector and stream length, filled by Read from a stream.
Imports ValteRix.OLE

Friend Interface IDirectoryEntry
    ReadOnly Property ChildID As Integer
    ReadOnly Property CLSID As Guid
    ReadOnly Property ColorFlag As DEColor
    ReadOnly Property DateCreated As DateTime
    ReadOnly Property DateModified As DateTime
    ReadOnly Property IsPropertySet As Boolean
    ReadOnly Property LeftSiblingID As Integer
    ReadOnly Property Name As String
    ReadOnly Property RightSiblingID As Integer
    ReadOnly Property SectorID As Integer
    ReadOnly Property State As Integer
    ReadOnly Property StreamLength As Long
    Sub Read(stream As IO.Stream)
    Function GetPropertySetName() As String
End Interface
