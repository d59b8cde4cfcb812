#Region " Imports "

Option Strict On
Option Explicit On
Option Infer Off


Imports System.IO
Imports Microsoft.Win32.SafeHandles
Imports System.Text
Imports ValteRix.IO
Imports ValteRix.Extensions

#End Region


Namespace OLE

#Region " Public Classes "

    ''' <summary>
    ''' Represents a Compound File.
    ''' </summary>
    ''' <remarks>A Compound File is a world within a world. It is a file, which contains files.</remarks>
    Public Class CompoundFile : Implements IDisposable

#Region " Private Members "

        ''' <summary>
        ''' The compound file header.
        ''' </summary>
        Private _cfHeader As FileHeader

        ''' <summary>
        ''' The compound sector's directory entries.
        ''' </summary>
        Private _directoryEntries As New List(Of DirectoryEntry)

        ''' <summary>
        ''' The path to the compound file.
        ''' </summary>
        Private _path As String = String.Empty

        ''' <summary>
        ''' The compound file stream.
        ''' </summary>
        Private _stream As Stream

        ''' <summary>
        ''' The length in bytes of the compound file.
        ''' </summary>
        Private _streamLength As Long

        ''' <summary>
        ''' Size in bytes of each sector in the compound file.
        ''' </summary>
        Private _bytesPerSector As Integer

        ''' <summary>
        ''' Size in bytes of each 'mini' sector in the compound file.
        ''' </summary>
        Private _bytesPerMinisector As Integer

        ''' <summary>
        ''' Number of 4-Byte Integers per sector.
        ''' </summary>
        Private _intsPerSector As Integer

        ''' <summary>
        ''' Maximum number of sectors that can be addressed by the compound file.
        ''' </summary>
        Private _maxAddressableSectorCount As Integer

        ''' <summary>
        ''' Number of mini stream sectors packed into one full sector.
        ''' </summary>
        Private _numMinisectors As Integer

        ''' <summary>
        ''' The data in the file allocation tables(s).
        ''' </summary>
        Private _fat As List(Of Integer)

        ''' <summary>
        ''' The data in the mini file allocation table(s).
        ''' </summary>
        Private _mfat As List(Of Integer)

        ''' <summary>
        ''' If this compound file was created with a specified stream,
        ''' this value represents the offset of the first byte in the stream.
        ''' </summary>
        Private _offset As Long

        ''' <summary>
        ''' Indicates whether this instance had already been disposed.
        ''' </summary>
        Private _isDisposed As Boolean

        ''' <summary>
        ''' Locks resources during concurrent access.
        ''' </summary>
        Private ReadOnly _disposeLock As New Object

#End Region

#Region " Constructors "

        ''' <summary>
        ''' Initializes a new instance of the <see cref="CompoundFile"/> class.
        ''' </summary>
        ''' <param name="filePath">The path to the compound file.</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal filePath As String)

            Me.Load(filePath:=filePath)

        End Sub

        ''' <summary>
        ''' Initializes a new instance of the <see cref="CompoundFile"/> class.
        ''' </summary>
        ''' <param name="stream">The stream containing an open Compound File.</param>
        Public Sub New(ByVal stream As Stream)

            Me.Load(stream:=stream, offset:=0)

        End Sub

        ''' <summary>
        ''' Initializes a new instance of the <see cref="CompoundFile"/> class.
        ''' </summary>
        ''' <param name="stream">The stream containing an open Compound File.</param>
        ''' <param name="offset">The offset of the first byte of the Compound File to load.</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal stream As Stream, ByVal offset As Long)

            Me.Load(stream:=stream, offset:=offset)

        End Sub

#End Region

        ''' <summary>
        ''' Gets data useful for debugging.
        ''' </summary>
        Public ReadOnly Property DebugData() As String
            Get

                Dim dt As Date = Now

                Dim sb As New StringBuilder
                With sb
                    .AppendFormat("Compound File Storage Debug Info - {0}", dt).AppendLine.AppendLine.AppendLine()
                    .AppendFormat("FILE INFORMATION: {0}", _path).AppendLine()
                    .Append(New String("-"c, 165)).AppendLine()

                    .Append("GUID:".PadRight(34)).Append(BitConverter.ToString(Me._cfHeader.Signature)).AppendLine()
                    .Append("Version:".PadRight(34)).Append("v"c) _
                                                    .Append(Me._cfHeader.MajorVersion.ToString) _
                                                    .Append("."c).Append(Me._cfHeader.MinorVersion.ToString).AppendLine()

                    .Append("CLSID:".PadRight(34)).Append("{" & Me._cfHeader.Clsid.ToString() & "}").AppendLine()

                    If (Me._cfHeader.ByteOrder = -2) Then
                        .Append("ByteOrder:".PadRight(34)).Append("0x").Append(String.Format("{0:x}", Me._cfHeader.ByteOrder)).Append(" (Stored as: Intel, LittleEndian, no conversion needed)").AppendLine()
                    Else
                        .Append("ByteOrder:".PadRight(34)).Append("0x").Append(String.Format("{0:x}", Me._cfHeader.ByteOrder)).Append(" (Stored as: Intel, LittleEndian, conversion required)").AppendLine()
                    End If

                    .Append("Sector Size:".PadRight(34)).Append(Me._cfHeader.SectorSize).Append(" Bytes (" & CStr(Me._bytesPerSector) & ") ").AppendLine()
                    .Append("Mini-Stream Sector Size:".PadRight(34)).Append(Me._cfHeader.MiniFATSectorSize).Append(" Bytes (" & CStr(Me._bytesPerMinisector) & ") ").AppendLine()
                    .Append("Reserved1:".PadRight(34)).Append(Me._cfHeader.MinimumStandardStreamSize).AppendLine()
                    .Append("First FAT Sector ID:".PadRight(34)).Append("0x").Append(String.Format("{0:x}", Me._cfHeader.FATSectorIds(0))).Append(" (" & CStr(Me._cfHeader.FATSectorIds(0))).Append(") @" & CStr(Me.SectorIdToAbsoluteOffset(sectorID:=Me._cfHeader.FATSectorIds(0))) & ")").AppendLine()

                    .Append("Number of FAT Sectors:".PadRight(34)).Append(Me._cfHeader.NumFATSectors).AppendLine()

                    If (Me._cfHeader.FirstDifatSectorID = -2) Then
                        .Append("First Difat Sector ID:".PadRight(34)).Append("0x").Append(String.Format("{0:x}", Me._cfHeader.FirstDifatSectorID)).Append(" (END OF CHAIN) ").AppendLine()
                    Else
                        .Append("First Difat Sector ID:".PadRight(34)).Append("0x").Append(String.Format("{0:x}", Me._cfHeader.FirstDifatSectorID)).Append(" (" & CStr(Me._cfHeader.FirstDifatSectorID)).Append(") @" & CStr(Me.SectorIdToAbsoluteOffset(sectorID:=Me._cfHeader.FirstDifatSectorID)) & ")").AppendLine()
                    End If

                    .Append("Number of DIFAT Sectors:".PadRight(34)).Append(Me._cfHeader.NumDifatSectors).AppendLine()

                    If (Me._cfHeader.MiniFATSectorID = -2) Then
                        .Append("First Mini-Stream Sector ID:".PadRight(34)).Append("0x").Append(String.Format("{0:x}", Me._cfHeader.MiniFATSectorID)).Append(" (END OF CHAIN) ").AppendLine()
                    Else
                        .Append("First Mini-Stream Sector ID:".PadRight(34)).Append("0x").Append(String.Format("{0:x}", Me._cfHeader.MiniFATSectorID)).Append(" (" & CStr(Me._cfHeader.MiniFATSectorID)).Append(") @" & CStr(Me.SectorIdToAbsoluteOffset(sectorID:=Me._cfHeader.MiniFATSectorID)) & ")").AppendLine()
                    End If

                    .Append("First Directory Sector ID:".PadRight(34)).Append("0x").Append(String.Format("{0:x}", Me._cfHeader.FirstDirectorySectorID)).Append(" (" & CStr(Me._cfHeader.FirstDirectorySectorID)).Append(") @" & CStr(Me.SectorIdToAbsoluteOffset(sectorID:=Me._cfHeader.FirstDirectorySectorID)) & ")").AppendLine()

                    .Append("Number of Mini-Stream Sectors:".PadRight(34)).Append(Me._cfHeader.NumMiniFATSectors).AppendLine()

                    .Append("Actual File Size:".PadRight(34)).Append(Me._stream.Length.ToString("#,##0")).Append(" bytes (").Append(Me._stream.Length.ToFormattedString).Append(")"c).AppendLine()
                    .Append("Total Sectors:".PadRight(34)).Append(Me._maxAddressableSectorCount).AppendLine().AppendLine() _
                                                          .AppendLine()

                    'DID, which is DirectoryEntry ID, considered the sector ID.
                    .Append("DID".PadRight(5))

                    'Name
                    .Append("Name".PadRight(38))

                    'Creation Time
                    .Append("Creation Time".PadRight(28))

                    'Modified Time
                    .Append("Last Modified Time".PadRight(28))

                    'StorageType (stgty)
                    .Append("Type".PadRight(11))

                    'Color Flag (bflags)
                    .Append("Color".PadRight(7))

                    'Left SibID (sid_left_sib)
                    .Append("Left SibID".PadLeft(8))

                    'Right SibID (sid_right_sib)
                    .Append("Right SibID".PadLeft(8))

                    'Child SibID (sid_child_sib)
                    .Append("Child SibID".PadLeft(8))

                    'Start Sector ID (sectId)
                    .Append("Start SectorID".PadLeft(13))

                    'Directory Length (dirSize)
                    .Append("Directory Length".PadLeft(11)).AppendLine()
                    .Append(New String("-"c, 165)).AppendLine()

                    For i As Integer = 0 To (Me._directoryEntries.Count - 1)

                        Dim dirEntry As DirectoryEntry = Me._directoryEntries(i)

                        .Append(i.ToString.PadRight(5))

                        Dim entryName As String = dirEntry.Name
                        entryName = entryName.Replace(Convert.ToChar(&H1), CharReplacement)
                        entryName = entryName.Replace(Convert.ToChar(&H5), CharReplacement)
                        .Append(entryName.PadRight(38))

                        .Append(dirEntry.DateCreated.ToString(CFConstants.DATE_TIME_STRING_FORMAT).PadRight(28))
                        .Append(dirEntry.DateModified.ToString(CFConstants.DATE_TIME_STRING_FORMAT).PadRight(28))

                        .Append(dirEntry.Type.ToString.PadRight(11))

                        .Append(dirEntry.ColorFlag.ToString.PadRight(7))

                        If (dirEntry.LeftSiblingID <> -1) Then
                            .Append(dirEntry.LeftSiblingID.ToString.PadLeft(8))
                        Else
                            .Append(String.Empty.PadLeft(8))
                        End If

                        If (dirEntry.RightSiblingID <> -1) Then
                            .Append(dirEntry.RightSiblingID.ToString.PadLeft(8))
                        Else
                            .Append(String.Empty.PadLeft(8))
                        End If

                        If (dirEntry.ChildID <> -1) Then
                            .Append(dirEntry.ChildID.ToString.PadLeft(8))
                        Else
                            .Append(String.Empty.PadLeft(8))
                        End If

                        .Append(dirEntry.SectorID.ToString.PadLeft(13))

                        .Append(dirEntry.StreamLength.ToString.PadLeft(11)).AppendLine()
                    Next

                    Return .ToString

                End With

            End Get
        End Property

        ''' <summary>
        ''' Gets all of the directory entries this <see cref="CompoundFile"/> represents.
        ''' </summary>
        ''' <value>An array of DirectoryEntry objects.</value>
        Public ReadOnly Property DirectoryEntries() As List(Of DirectoryEntry)
            Get
                Return Me._directoryEntries
            End Get
        End Property

        ''' <summary>
        ''' Gets the path to the compound file, if this instance was loaded from disk.
        ''' </summary>
        ''' <value></value>
        Public ReadOnly Property FilePath() As String
            Get
                Return Me._path
            End Get
        End Property

        ''' <summary>
        ''' Gets the length of the sector (in bytes) of the <see cref="CompoundFile"/>.
        ''' </summary>
        Public ReadOnly Property SectorLength() As Integer
            Get
                Return Me._bytesPerSector
            End Get
        End Property

        ''' <summary>
        ''' Gets the maximum number of sectors that can be addressed in this <see cref="CompoundFile"/>.
        ''' </summary>
        Public ReadOnly Property MaxAddressableSectorCount As Integer
            Get
                Return Me._maxAddressableSectorCount
            End Get
        End Property

        ''' <summary>
        ''' Gets the physical length (in bytes) of this <see cref="CompoundFile"/>.
        ''' </summary>
        Public ReadOnly Property PhysicalLength() As Long
            Get
                Return (Me._maxAddressableSectorCount * Me._bytesPerSector)
            End Get
        End Property

        ''' <summary>
        ''' Gets the offset of the specified stream. Returns a value of '0'
        ''' if this instance was not created from a specified stream.
        ''' </summary>
        Public ReadOnly Property StreamOffset() As Long
            Get
                Return Me._offset
            End Get
        End Property

#Region " GetStream Methods "

        ''' <summary>
        ''' Gets the stream with the specified stream name.
        ''' </summary>
        ''' <param name="streamName">Name of stream.</param>
        ''' <returns>The corresponding stream if it exists, or null otherwise.</returns>
        ''' <remarks></remarks>
        Public Function GetStream(ByVal streamName As String) As Stream

            If Not ContainsStream(streamName) Then
                Return Nothing
            End If

            For Each entry As DirectoryEntry In Me._directoryEntries
                If (entry.Name = streamName) Then
                    Return Me.GetStream(entry)
                End If
            Next

            Return Nothing

        End Function

        ''' <summary>
        ''' Gets the stream represented by the specified DirectoryEntry
        ''' </summary>
        ''' <param name="entry">DirectoryEntry structure.</param>
        ''' <returns>The corresponding stream.</returns>
        Public Function GetStream(ByVal entry As DirectoryEntry) As Stream

            Dim stream As Stream = Nothing
            Dim sectorIDs As List(Of Integer)

            If (entry.StreamLength < Me._cfHeader.MinimumStandardStreamSize) Then

                'Get Mini-Stream
                sectorIDs = Me._GetSectorIds(sectorId:=entry.SectorID, storageType:=ChainType.Ministream)
                stream = Me._GetMiniStream(sectorIDs, entry.StreamLength)

                Return stream

            Else

                'Get regular stream
                sectorIDs = Me._GetSectorIds(sectorId:=entry.SectorID, storageType:=ChainType.RegularStream)
                stream = Me._GetStream(sectorIDs, entry.StreamLength)

                Return stream

            End If

        End Function

#End Region

        ''' <summary>
        ''' Determines whether the specified stream name exists within this storage.
        ''' </summary>
        ''' <param name="streamName">Name of the stream.</param>
        Public Function ContainsStream(ByVal streamName As String) As Boolean

            For Each directoryEntry As DirectoryEntry In Me.DirectoryEntries

                If (streamName = directoryEntry.Name) Then
                    Return True
                End If
            Next

            Return False

        End Function

        ''' <summary>
        ''' Checks for the existence of a property set in the <see cref="CompoundFile"/>.
        ''' </summary>
        Public Function ContainsPropertySet(ByVal name As String) As Boolean

            For Each entry As DirectoryEntry In Me.DirectoryEntries
                If String.Equals(entry.Name, Convert.ToChar(&H5) & name) Then
                    Return True
                End If
            Next

            Return False

        End Function


        ''' <summary>
        ''' Converts a specified sector ID to an absolute offset in the compound file stream.
        ''' </summary>
        ''' <param name="sectorID">ID of the sector.</param>
        ''' <returns>The absolute offset of the specified <paramref name="sectorID"/> in the compound file stream.</returns>
        Public Function SectorIdToAbsoluteOffset(ByVal sectorID As Integer) As Long

            Return (CLng(sectorID + 1) * Me._bytesPerSector) + Me._offset

        End Function

#Region " Private Methods "

        ''' <summary>
        ''' Loads and populates this instance using the specified compound file path.
        ''' </summary>
        ''' <param name="filePath"></param>
        Private Sub Load(ByVal filePath As String)

            If (String.IsNullOrEmpty(filePath)) Then
                Throw New CFException("Cannot load Compound File Storage from null/empty path.")
            End If

            Me._path = filePath
            Dim stream As FileStream = Nothing

            Try

                If Not PathHelper.HasLongPathPrefix(filePath) Then
                    filePath = PathHelper.AddLongPathPrefix(filePath)
                End If

                Dim handle As SafeFileHandle = NativeMethods.CreateFile(filePath, _
                                                                        NativeConstants.EFileAccess.GenericRead, _
                                                                        NativeConstants.EFileShare.Read, _
                                                                        IntPtr.Zero, _
                                                                        NativeConstants.ECreationDisposition.OpenExisting, _
                                                                        CType(0, NativeConstants.EFileAttributes), _
                                                                        IntPtr.Zero)

                If (handle.IsInvalid) Then
                    Throw New IOException(String.Format("Storage.Load Error: {0}", NativeMethods.GetLastError()))
                End If

                stream = New FileStream(handle, FileAccess.Read)
                stream.Seek(0, SeekOrigin.Begin)

                Me._LoadMetaData(stream)

            Catch

                'A file that fails to load is closed here; only a loaded one is kept until Dispose.
                If stream IsNot Nothing Then stream.Dispose()
                Throw

            End Try

        End Sub

        Private Sub Load(ByVal stream As Stream, ByVal offset As Long)

            Me._offset = offset
            Me._LoadMetaData(stream)

        End Sub

        Private Sub _LoadMetaData(ByVal stream As Stream)

            If (stream Is Nothing) Then
                Throw New CFException("Cannot load Compound File Statge using a null stream.")
            End If

            If Not (stream.CanSeek) Then
                Throw New CFException("Cannot load Compound File Storage because stream type of '" & stream.GetType().ToString & "' cannot seek.")
            End If

            If (stream.Length = 0) Then
                Throw New CFException("Cannot load Compound File Storage with stream of length '0'.")
            End If

            Try

                Me._cfHeader = New FileHeader()
                Me._directoryEntries = New List(Of DirectoryEntry)()
                Me._stream = stream
                Me._streamLength = stream.Length

                'Seek only once the checks above passed, so a non-seekable stream gives a CFException:
                stream.Seek(Me._offset, SeekOrigin.Begin)
                Me._cfHeader.Load(stream)

                'Initialize convenience values here:
                Me._bytesPerSector = (1 << Me._cfHeader.SectorSize) 'Number of bytes per sector: 2^(sectorShift)
                Me._bytesPerMinisector = (1 << Me._cfHeader.MiniFATSectorSize)
                Me._intsPerSector = Me._bytesPerSector \ 4         'Int32 = 4 bytes.
                Me._maxAddressableSectorCount = (Me._cfHeader.NumFATSectors * Me._intsPerSector)
                Me._numMinisectors = Me._bytesPerSector \ Me._bytesPerMinisector

                Me._fat = New List(Of Integer)(_maxAddressableSectorCount)

                'Initialize the fat to 'free' sectors:
                For i As Integer = 0 To Me._maxAddressableSectorCount - 1
                    Me._fat.Add(-1)
                Next

                'Populate the fat by hopping through the sector chain(s),
                'starting from the sector ID indicating the secctor containing the fat:
                If Not Me._InitializeFat() Then
                    Throw New CFCorruptedFileException("Cannot load Compound File: FAT initialization failed or file is corrupted.")
                End If

                'Load directory entries:
                Me._FillDirectoryEntries()

                If (Me._directoryEntries.Count = 0) Then
                    Return
                End If

                Me._LoadMiniFAT()

            Catch
                Throw
            End Try

        End Sub

        ''' <summary>
        ''' Subroutine responsible for populating the file-allocation table.
        ''' </summary>
        Private Function _InitializeFat() As Boolean

            Dim br As New BinaryReader(Me._stream)

            Dim fatAllocTable As List(Of Integer) = Me._GetFatSectorIds

            Dim fatSectorCount As Integer = fatAllocTable.Count - 1
            Dim fatMaxEntryCount As Integer = Me._fat.Count - 1
            Dim fatEntryIndex As Integer
            Dim fatSectorValue As Integer
            Dim fatSectorID As Integer
            Dim sectorOffset As Long

            For fatSectorIndex As Integer = 0 To fatSectorCount

                'Get the Sector ID stored at the specified sector index of the FatAlloc Table:
                fatSectorID = fatAllocTable(fatSectorIndex)

                'Compute the offset of the specified Fat Sector ID:
                sectorOffset = Me.SectorIdToAbsoluteOffset(sectorID:=fatSectorID)

                'If the sector extends past the file's length, initialization fails:
                If ((sectorOffset + _bytesPerSector) > Me._streamLength) Then
                    Return False
                End If

                'Seek stream to offset:
                br.BaseStream.Seek(sectorOffset, SeekOrigin.Begin)

                For fatSectorOffset As Integer = 0 To _intsPerSector - 1

                    If (fatSectorOffset > fatMaxEntryCount) Then
                        Exit For
                    End If

                    'Get the value stored in the sector:
                    fatSectorValue = br.ReadInt32()

                    If (fatSectorValue = 0 OrElse
                        fatSectorValue = fatEntryIndex) Then

                        fatSectorValue = -2
                    End If

                    Me._fat(fatEntryIndex) = fatSectorValue
                    fatEntryIndex += 1

                Next

            Next

            Return True

        End Function

        Private Sub _LoadMiniFAT()

            '' Get all sector IDs for sectors containing the mini-fat:
            Dim minifatSectors As List(Of Integer) = Me._GetSectorIds(sectorId:=Me._cfHeader.MiniFATSectorID,
                                                                      storageType:=ChainType.RegularStream)

            Me._mfat = New List(Of Integer)

            ' Get the Mini Stream containing the mini stream file allocation table:
            Dim miniStream As Stream = Me._GetStream(minifatSectors)
            Dim br As New BinaryReader(miniStream)

            Dim maxOffset As Long = br.BaseStream.Length

            br.BaseStream.Seek(0, SeekOrigin.Begin)

            ' Read each entry in the mini-fat sector chain and add it to the mini-fat:
            Do Until (br.BaseStream.Position + 4) > maxOffset
                Me._mfat.Add(br.ReadInt32())
            Loop

        End Sub

        Private Function _GetSectorIds(ByVal sectorId As Integer, ByVal storageType As ChainType) As List(Of Integer)

            Select Case storageType

                Case ChainType.RegularStream
                    Return Me._GetSectorIdChainFromFat(sectorId)

                Case ChainType.Ministream
                    Return Me._GetSectorIdChainFromMiniFat(sectorId)

                Case ChainType.FatAllocTable
                    Return Me._GetFatSectorIds()

                Case ChainType.Difat
                    Return Me._GetDifatSectorIds()

            End Select

            Throw New CFCorruptedFileException("Internal Storage Error: Invalid storage type specified.")


        End Function

#Region " Private MS-CFB-Specific Methods "

        ''' <summary>
        ''' Gets the chain of sector ID's starting at the specified sector, using the file allocation table.
        ''' </summary>
        ''' <returns>The Sector Id's of the chain.</returns>
        Private Function _GetSectorIdChainFromFat(ByVal sectorId As Integer) As List(Of Integer)

            Dim sectorIdChain As New List(Of Integer)
            Dim currentSectorId As Integer = sectorId

            Select Case sectorId

                Case -2, -1
                    Return sectorIdChain

            End Select

            If (currentSectorId < 0 OrElse currentSectorId >= Me._fat.Count) Then
                Throw New CFCorruptedFileException("Cannot read sector chain: sector ID is out of range of the FAT.")
            End If

            sectorIdChain.Add(currentSectorId)

            'Hop through the sector chain until its end:
            Do

                currentSectorId = Me._fat(currentSectorId)

                Select Case currentSectorId

                    Case -2, -1
                        Exit Do

                End Select

                If (currentSectorId < 0 OrElse currentSectorId >= Me._fat.Count) Then
                    Throw New CFCorruptedFileException("Cannot read sector chain: sector ID is out of range of the FAT.")
                End If

                'A chain can never be longer than the number of entries in the table:
                If (sectorIdChain.Count >= Me._fat.Count) Then
                    Throw New CFCorruptedFileException("Cannot read sector chain: the FAT chain contains a cycle.")
                End If

                sectorIdChain.Add(currentSectorId)

            Loop

            Return sectorIdChain

        End Function

        ''' <summary>
        ''' Gets the chain of sector ID's starting at the specified sector, using the mini file allocation table.
        ''' </summary>
        ''' <returns>The Sector Id's of the chain.</returns>
        Private Function _GetSectorIdChainFromMiniFat(ByVal sectorId As Integer) As List(Of Integer)

            Dim sectorIdChain As New List(Of Integer)
            Dim currentSectorId As Integer = sectorId

            Select Case sectorId

                Case -2, -1
                    Return sectorIdChain

            End Select

            If (currentSectorId < 0 OrElse currentSectorId >= Me._mfat.Count) Then
                Throw New CFCorruptedFileException("Cannot read sector chain: sector ID is out of range of the mini FAT.")
            End If

            sectorIdChain.Add(currentSectorId)

            'Hop through the sector chain until its end:
            Do

                Dim previousSectorId As Integer = currentSectorId
                currentSectorId = Me._mfat(currentSectorId)

                If (currentSectorId = -1 OrElse currentSectorId = -2 OrElse currentSectorId = previousSectorId) Then
                    Exit Do
                End If

                If (currentSectorId < 0 OrElse currentSectorId >= Me._mfat.Count) Then
                    Throw New CFCorruptedFileException("Cannot read sector chain: sector ID is out of range of the mini FAT.")
                End If

                'A chain can never be longer than the number of entries in the table:
                If (sectorIdChain.Count >= Me._mfat.Count) Then
                    Throw New CFCorruptedFileException("Cannot read sector chain: the mini FAT chain contains a cycle.")
                End If

                sectorIdChain.Add(currentSectorId)

            Loop

            Return sectorIdChain

        End Function

        ''' <summary>
        ''' Gets the sector ID's containing the File Allocation Table.
        ''' </summary>
        ''' <returns>The Sector Id's corresponding to the compound file's Fat table sectors.</returns>
        ''' <remarks></remarks>
        Private Function _GetFatSectorIds() As List(Of Integer)

            Dim sectorIDs As New List(Of Integer)
            Dim sectorID As Integer = -2
            Dim DifatSectorIds As List(Of Integer) = Me._GetDifatSectorIds()
            Dim i As Integer

            'The first 109 sector IDs are kept in the Header:
            i = 0
            Do Until (i >= Me._cfHeader.NumFATSectors) OrElse (i >= 109)

                sectorID = Me._cfHeader.FATSectorIds(i)
                sectorIDs.Add(sectorID)
                i += 1

            Loop

            'If the DIFAT sector count is greater than zero then we have more sector IDs to retrieve (109 +):
            If (DifatSectorIds.Count > 0) Then

                Dim br As New BinaryReader(Me._stream)
                Dim diffatIndex As Integer = 109
                Dim idsPerDifatSector As Integer = (_bytesPerSector \ 4) - 1
                Dim difatSectorIdCount As Integer = DifatSectorIds.Count - 1

                For i = 0 To difatSectorIdCount

                    sectorID = DifatSectorIds(i)
                    br.BaseStream.Seek(SectorIdToAbsoluteOffset(sectorID), SeekOrigin.Begin)

                    For j As Integer = 0 To idsPerDifatSector - 1

                        sectorID = br.ReadInt32()

                        If (diffatIndex >= Me._cfHeader.NumFATSectors) Then Exit For
                        sectorIDs.Add(sectorID)
                        diffatIndex += 1

                    Next

                Next

            End If

            Return sectorIDs

        End Function

        Private Function _GetDifatSectorIds() As List(Of Integer)

            Dim br As New BinaryReader(Me._stream)
            Dim sectorIds As New List(Of Integer)

            'Determine what the first DIFAT sector Id is.
            Dim sectorId As Integer = -2

            If (Me._cfHeader.NumDifatSectors <> 0) Then
                sectorId = Me._cfHeader.FirstDifatSectorID
                sectorIds.Add(sectorId)
                Dim i As Integer = 1
                Do

                    'Seek to end of Difat Sector:
                    br.BaseStream.Seek(SectorIdToAbsoluteOffset(sectorId) + _bytesPerSector - 4, SeekOrigin.Begin)
                    sectorId = br.ReadInt32() 'Read next sector value in the difat chain

                    If (sectorId = -1 OrElse sectorId = -2 OrElse i >= Me._cfHeader.NumDifatSectors) Then
                        Exit Do
                    End If

                    sectorIds.Add(sectorId)
                    i += 1

                Loop

            End If

            Return sectorIds

        End Function

#End Region

        ''' <summary>
        ''' Subroutine: for each sector ID in the directory sector chain, locate and read each
        ''' directory entry and store it in the compound file's (this) list of directory entries.
        ''' </summary>
        Private Sub _FillDirectoryEntries()

            ' Find and read each sector in the Directory-Sector chain, and populate the directory entries
            ' member of this instance. Upon this subrutine's return, the directory entries member will contain
            ' nodes representing both Storage and Stream objects.

            ' Get Sector ID's for sectors containing the directory entries:
            Dim sectorIds As List(Of Integer) = Me._GetSectorIds(sectorId:=Me._cfHeader.FirstDirectorySectorID,
                                                                 storageType:=ChainType.RegularStream)

            If (Me._cfHeader.FirstDirectorySectorID = -2) Then
                Me._cfHeader.FirstDirectorySectorID = sectorIds(0)
            End If

            ' Read the directory sectors:
            Dim directoryEntryStream As Stream = Me._GetStream(sectorIds)

            ' Sector 0 - First sector in the chain contains root (at offset 0)
            directoryEntryStream.Seek(0, SeekOrigin.Begin)

            'Keep stream counters to the sectors physical address range:
            Do Until (directoryEntryStream.Position >= (sectorIds.Count * _bytesPerSector))

                Dim dirEntry As New DirectoryEntry()
                dirEntry.Read(directoryEntryStream)

                If Not (String.IsNullOrEmpty(dirEntry.Name)) Then
                    Me._directoryEntries.Add(dirEntry)
                End If

            Loop

        End Sub

#Region " ORIGINAL METHODS "

        ''' <summary>
        ''' Gets the difference between the stream length and the combined length of the given number of sectors.
        ''' </summary>
        ''' <returns>The difference in bytes.</returns>
        Private Function _GetOffset(ByVal sectorCount As Integer, _
                                    ByVal sectorSize As Integer, _
                                    ByVal totalStreamLength As Long) As Long

            Return totalStreamLength - _
                   (CLng(sectorCount) * (sectorSize))

        End Function

        ''' <summary>
        ''' Algorithm reads in all sectors given in List(Of Integer).
        ''' </summary>
        Private Function _GetStream(ByVal sectorIds As List(Of Integer), ByVal streamLength As Long) As Stream

            Dim stream As New MemoryStream()
            Dim sectorData As Byte()
            Dim br As New BinaryReader(Me._stream)

            'Each stream is always a multiple of sectorSize.  However, we need to read
            'only the minimum number of bytes to fill in stream "length" number of bytes.
            ' Computes the number of bytes to read from the last sector:
            Dim totalBytes As Integer = CInt(Me.SectorLength + Me._GetOffset(sectorIds.Count, _bytesPerSector, streamLength))
            Dim maxListIndex As Integer = sectorIds.Count - 1

            For i As Integer = 0 To maxListIndex

                Dim absoluteOffset As Long = Me.SectorIdToAbsoluteOffset(sectorIds(i))
                br.BaseStream.Seek(absoluteOffset, SeekOrigin.Begin)

                If (i = maxListIndex) AndAlso (totalBytes <> 0) Then
                    sectorData = br.ReadBytes(totalBytes)
                Else
                    sectorData = br.ReadBytes(_bytesPerSector)
                End If

                stream.Write(sectorData, 0, sectorData.Length)

            Next

            Return stream

        End Function

        ''' <summary>
        ''' Reads in each sector given by List(Of Integer) and returns a stream.
        ''' </summary>
        Private Function _GetStream(ByVal sectorIds As List(Of Integer)) As Stream

            Dim cfStream As New MemoryStream(sectorIds.Count * _bytesPerSector)
            Dim br As New BinaryReader(Me._stream)

            For i As Integer = 0 To sectorIds.Count - 1
                br.BaseStream.Seek(Me.SectorIdToAbsoluteOffset(sectorIds(i)), SeekOrigin.Begin)
                'A last sector cut short by the end of the file is padded with zeros to a whole sector:
                Dim sectorData As Byte() = br.ReadBytes(_bytesPerSector)
                ReDim Preserve sectorData(_bytesPerSector - 1)
                cfStream.Write(sectorData, 0, _bytesPerSector)
            Next

            Return cfStream

        End Function

        ''' <summary>
        ''' Gets a ministream given a list of mini sector id's and a total byteCount.
        ''' </summary>
        Private Function _GetMiniStream(ByVal sectorIds As List(Of Integer), _
                                        ByVal streamLength As Long) As Stream

            'We locate each mini sector within the full ministream, and read it into a MemoryStream.
            Dim stream As New MemoryStream()
            Dim sectorData As Byte()
            Dim br As New BinaryReader(Me._stream)

            Dim totalBytes As Integer = CInt(Me._bytesPerMinisector + Me._GetOffset(sectorIds.Count, _bytesPerMinisector, streamLength))
            Dim maxListIndex As Integer = sectorIds.Count - 1

            Dim sectorId As Integer
            Dim miniStreamSectorIDs As List(Of Integer) = Me._GetSectorIds(Me._directoryEntries(0).SectorID, ChainType.RegularStream)
            Dim absoluteMiniStreamSectorIndex As Integer
            Dim ministreamOffset As Long

            Dim indexOffset As Integer
            Dim ministreamSectorIndex As Integer

            For i As Integer = 0 To maxListIndex

                sectorId = sectorIds(i)

                indexOffset = (sectorId \ _numMinisectors)
                ministreamSectorIndex = (sectorId Mod _numMinisectors) * _bytesPerMinisector
                absoluteMiniStreamSectorIndex = miniStreamSectorIDs(indexOffset)

                ministreamOffset = Me.SectorIdToAbsoluteOffset(absoluteMiniStreamSectorIndex)

                br.BaseStream.Seek(ministreamOffset + ministreamSectorIndex, SeekOrigin.Begin)

                If (i = maxListIndex) AndAlso (totalBytes <> 0) Then
                    sectorData = br.ReadBytes(totalBytes)
                Else
                    sectorData = br.ReadBytes(_bytesPerMinisector)
                End If

                stream.Write(sectorData, 0, sectorData.Length)

            Next

            Return stream

        End Function

#End Region

#End Region

#Region " IDisposable Implementation "

        ''' <summary>
        ''' Disposes of resources.
        ''' </summary>
        ''' <param name="disposing"></param>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)

            Try

                If Not (Me._isDisposed) Then

                    SyncLock (Me._disposeLock)

                        If disposing Then

                            Me._stream.Dispose()
                            Me._stream.Close()
                            Me._stream = Nothing

                            If Me._fat IsNot Nothing Then
                                Me._fat.Clear()
                                Me._fat = Nothing
                            End If

                            If (Me._mfat IsNot Nothing) Then
                                Me._mfat.Clear()
                                Me._mfat = Nothing
                            End If

                            If (Me._directoryEntries IsNot Nothing) Then
                                Me._directoryEntries.Clear()
                                Me._directoryEntries = Nothing
                            End If

                        End If

                    End SyncLock

                End If

            Finally
                Me._isDisposed = True
            End Try

        End Sub

        ''' <summary>
        ''' Disposes of this instance's resources.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            Me.Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

#End Region

    End Class

#End Region

End Namespace
