' Holds a snapshot of one disk drive's properties as plain fields behind get/set pairs, named
' after the Win32_DiskDrive class noted at the end of the file. No member fills, validates or
' derives any value, so each property returns exactly what a caller last assigned, or the type's
' default if it was never set. Instances share no state and need no call order. ToString is the
' only member that reads more than one field, combining Index and Caption into a display label.
Imports System.Management

''' <summary>
''' Only the implicit constructor exists, so a new instance starts with every String and array as
''' Nothing, every number as 0, every Boolean as False and InstallDate as DateTime.MinValue. Callers
''' must check for Nothing before using any string or array member.
''' </summary>
Public Class Win32DiskDrive
#Region "Properties"

    ''' <summary>
    ''' Kept as a raw UInt16 code that the class never maps to text, so 0 means either a field that
    ''' was never set or a stored zero.
    ''' </summary>
    Private mAvailability As UInt16
    Public Property Availability() As UInt16
        Get
            Return Me.mAvailability
        End Get
        Set(value As UInt16)
            Me.mAvailability = value
        End Set
    End Property

    Private mBytesPerSector As UInt32
    Public Property BytesPerSector() As UInt32
        Get
            Return Me.mBytesPerSector
        End Get
        Set(value As UInt32)
            Me.mBytesPerSector = value
        End Set
    End Property

    ''' <summary>
    ''' Arrays are kept by reference: the setter stores the caller's array object and the getter
    ''' returns that same object. Changing an element through either side changes what every holder
    ''' sees, and Nothing stays Nothing rather than becoming an empty array.
    ''' </summary>
    Private mCapabilities As UInt16()
    Public Property Capabilities() As UInt16()
        Get
            Return Me.mCapabilities
        End Get
        Set(value As UInt16())
            Me.mCapabilities = value
        End Set
    End Property

    ''' <summary>
    ''' Nothing ties this array's length to Capabilities, so a caller pairing the two by position
    ''' must first check that both are non-Nothing and equally long.
    ''' </summary>
    Private mCapabilityDescriptions As String()
    Public Property CapabilityDescriptions() As String()
        Get
            Return Me.mCapabilityDescriptions
        End Get
        Set(value As String())
            Me.mCapabilityDescriptions = value
        End Set
    End Property

    Private mCaption As String
    Public Property Caption() As String
        Get
            Return Me.mCaption
        End Get
        Set(value As String)
            Me.mCaption = value
        End Set
    End Property

    Private mCompressionMethod As String
    Public Property CompressionMethod() As String
        Get
            Return Me.mCompressionMethod
        End Get
        Set(value As String)
            Me.mCompressionMethod = value
        End Set
    End Property

    ''' <summary>
    ''' Unsigned, so it cannot carry a negative value; an instance that was never assigned reads 0
    ''' here, the same as one assigned 0.
    ''' </summary>
    Private mConfigManagerErrorCode As UInt32
    Public Property ConfigManagerErrorCode() As UInt32
        Get
            Return Me.mConfigManagerErrorCode
        End Get
        Set(value As UInt32)
            Me.mConfigManagerErrorCode = value
        End Set
    End Property

    ''' <summary>
    ''' Boolean properties default to False, so an unfilled instance reports False here rather than
    ''' an unknown state; the same holds for ErrorCleared, MediaLoaded, NeedsCleaning and
    ''' PowerManagementSupported.
    ''' </summary>
    Private mConfigManagerUserConfig As Boolean
    Public Property ConfigManagerUserConfig() As Boolean
        Get
            Return Me.mConfigManagerUserConfig
        End Get
        Set(value As Boolean)
            Me.mConfigManagerUserConfig = value
        End Set
    End Property

    Private mCreationClassName As String
    Public Property CreationClassName() As String
        Get
            Return Me.mCreationClassName
        End Get
        Set(value As String)
            Me.mCreationClassName = value
        End Set
    End Property

    ''' <summary>
    ''' The three block-size properties are independent fields, and nothing keeps MinBlockSize &lt;=
    ''' DefaultBlockSize &lt;= MaxBlockSize, so a reader comparing them must not assume that order.
    ''' </summary>
    Private mDefaultBlockSize As UInt64
    Public Property DefaultBlockSize() As UInt64
        Get
            Return Me.mDefaultBlockSize
        End Get
        Set(value As UInt64)
            Me.mDefaultBlockSize = value
        End Set
    End Property

    Private mDescription As String
    Public Property Description() As String
        Get
            Return Me.mDescription
        End Get
        Set(value As String)
            Me.mDescription = value
        End Set
    End Property

    ''' <summary>
    ''' A plain string with no uniqueness check: two instances may hold the same value, and neither
    ''' ToString nor any other member here uses it.
    ''' </summary>
    Private mDeviceID As String
    Public Property DeviceID() As String
        Get
            Return Me.mDeviceID
        End Get
        Set(value As String)
            Me.mDeviceID = value
        End Set
    End Property

    Private mErrorCleared As Boolean
    Public Property ErrorCleared() As Boolean
        Get
            Return Me.mErrorCleared
        End Get
        Set(value As Boolean)
            Me.mErrorCleared = value
        End Set
    End Property

    Private mErrorDescription As String
    Public Property ErrorDescription() As String
        Get
            Return Me.mErrorDescription
        End Get
        Set(value As String)
            Me.mErrorDescription = value
        End Set
    End Property

    Private mErrorMethodology As String
    Public Property ErrorMethodology() As String
        Get
            Return Me.mErrorMethodology
        End Get
        Set(value As String)
            Me.mErrorMethodology = value
        End Set
    End Property

    Private mFirmwareRevision As String
    Public Property FirmwareRevision() As String
        Get
            Return Me.mFirmwareRevision
        End Get
        Set(value As String)
            Me.mFirmwareRevision = value
        End Set
    End Property

    ''' <summary>
    ''' One of the two values ToString prints. Left unset it reads 0, so an unfilled instance and a
    ''' drive stored with index 0 both render as "DISK 0: ...".
    ''' </summary>
    Private mIndex As UInt32
    Public Property Index() As UInt32
        Get
            Return Me.mIndex
        End Get
        Set(value As UInt32)
            Me.mIndex = value
        End Set
    End Property

    ''' <summary>
    ''' DateTime is a value type and cannot be Nothing, so a missing date shows up as
    ''' DateTime.MinValue; callers testing for "no date" should compare against that value.
    ''' </summary>
    Private mInstallDate As DateTime
    Public Property InstallDate() As DateTime
        Get
            Return Me.mInstallDate
        End Get
        Set(value As DateTime)
            Me.mInstallDate = value
        End Set
    End Property

    Private mInterfaceType As String
    Public Property InterfaceType() As String
        Get
            Return Me.mInterfaceType
        End Get
        Set(value As String)
            Me.mInterfaceType = value
        End Set
    End Property

    Private mLastErrorCode As UInt32
    Public Property LastErrorCode() As UInt32
        Get
            Return Me.mLastErrorCode
        End Get
        Set(value As UInt32)
            Me.mLastErrorCode = value
        End Set
    End Property

    Private mManufacturer As String
    Public Property Manufacturer() As String
        Get
            Return Me.mManufacturer
        End Get
        Set(value As String)
            Me.mManufacturer = value
        End Set
    End Property

    Private mMaxBlockSize As UInt64
    Public Property MaxBlockSize() As UInt64
        Get
            Return Me.mMaxBlockSize
        End Get
        Set(value As UInt64)
            Me.mMaxBlockSize = value
        End Set
    End Property

    Private mMaxMediaSize As UInt64
    Public Property MaxMediaSize() As UInt64
        Get
            Return Me.mMaxMediaSize
        End Get
        Set(value As UInt64)
            Me.mMaxMediaSize = value
        End Set
    End Property

    Private mMediaLoaded As Boolean
    Public Property MediaLoaded() As Boolean
        Get
            Return Me.mMediaLoaded
        End Get
        Set(value As Boolean)
            Me.mMediaLoaded = value
        End Set
    End Property

    Private mMediaType As String
    Public Property MediaType() As String
        Get
            Return Me.mMediaType
        End Get
        Set(value As String)
            Me.mMediaType = value
        End Set
    End Property

    Private mMinBlockSize As UInt64
    Public Property MinBlockSize() As UInt64
        Get
            Return Me.mMinBlockSize
        End Get
        Set(value As UInt64)
            Me.mMinBlockSize = value
        End Set
    End Property

    Private mModel As String
    Public Property Model() As String
        Get
            Return Me.mModel
        End Get
        Set(value As String)
            Me.mModel = value
        End Set
    End Property

    Private mName As String
    Public Property Name() As String
        Get
            Return Me.mName
        End Get
        Set(value As String)
            Me.mName = value
        End Set
    End Property

    Private mNeedsCleaning As Boolean
    Public Property NeedsCleaning() As Boolean
        Get
            Return Me.mNeedsCleaning
        End Get
        Set(value As Boolean)
            Me.mNeedsCleaning = value
        End Set
    End Property

    Private mNumberOfMediaSupported As UInt32
    Public Property NumberOfMediaSupported() As UInt32
        Get
            Return Me.mNumberOfMediaSupported
        End Get
        Set(value As UInt32)
            Me.mNumberOfMediaSupported = value
        End Set
    End Property

    Private mPartitions As UInt32
    Public Property Partitions() As UInt32
        Get
            Return Me.mPartitions
        End Get
        Set(value As UInt32)
            Me.mPartitions = value
        End Set
    End Property

    Private mPNPDeviceID As String
    Public Property PNPDeviceID() As String
        Get
            Return Me.mPNPDeviceID
        End Get
        Set(value As String)
            Me.mPNPDeviceID = value
        End Set
    End Property

    ''' <summary>
    ''' Same reference semantics as Capabilities: the stored array is shared with whoever set it or
    ''' read it.
    ''' </summary>
    Private mPowerManagementCapabilities As UInt16()
    Public Property PowerManagementCapabilities() As UInt16()
        Get
            Return Me.mPowerManagementCapabilities
        End Get
        Set(value As UInt16())
            Me.mPowerManagementCapabilities = value
        End Set
    End Property

    Private mPowerManagementSupported As Boolean
    Public Property PowerManagementSupported() As Boolean
        Get
            Return Me.mPowerManagementSupported
        End Get
        Set(value As Boolean)
            Me.mPowerManagementSupported = value
        End Set
    End Property

    ''' <summary>
    ''' SCSIBus is UInt32 while SCSILogicalUnit, SCSIPort and SCSITargetId are UInt16, so code
    ''' copying all four into one variable type needs one wide enough for UInt32, because values
    ''' above 65535 will not fit in the narrower type.
    ''' </summary>
    Private mSCSIBus As UInt32
    Public Property SCSIBus() As UInt32
        Get
            Return Me.mSCSIBus
        End Get
        Set(value As UInt32)
            Me.mSCSIBus = value
        End Set
    End Property

    Private mSCSILogicalUnit As UInt16
    Public Property SCSILogicalUnit() As UInt16
        Get
            Return Me.mSCSILogicalUnit
        End Get
        Set(value As UInt16)
            Me.mSCSILogicalUnit = value
        End Set
    End Property

    Private mSCSIPort As UInt16
    Public Property SCSIPort() As UInt16
        Get
            Return Me.mSCSIPort
        End Get
        Set(value As UInt16)
            Me.mSCSIPort = value
        End Set
    End Property

    Private mSCSITargetId As UInt16
    Public Property SCSITargetId() As UInt16
        Get
            Return Me.mSCSITargetId
        End Get
        Set(value As UInt16)
            Me.mSCSITargetId = value
        End Set
    End Property

    ''' <summary>
    ''' The geometry properties and Size are each stored as given, and none is computed from the
    ''' others. For example, setting TotalCylinders to 100 and TracksPerCylinder to 255 leaves
    ''' TotalTracks at whatever it held before, not 25500.
    ''' </summary>
    Private mSectorsPerTrack As UInt32
    Public Property SectorsPerTrack() As UInt32
        Get
            Return Me.mSectorsPerTrack
        End Get
        Set(value As UInt32)
            Me.mSectorsPerTrack = value
        End Set
    End Property

    Private mSerialNumber As String
    Public Property SerialNumber() As String
        Get
            Return Me.mSerialNumber
        End Get
        Set(value As String)
            Me.mSerialNumber = value
        End Set
    End Property

    Private mSignature As UInt32
    Public Property Signature() As UInt32
        Get
            Return Me.mSignature
        End Get
        Set(value As UInt32)
            Me.mSignature = value
        End Set
    End Property

    ''' <summary>
    ''' UInt64 holds any value up to 18446744073709551615 without overflow. Nothing here converts it
    ''' to other units, so a display in larger units must divide by the caller's own factor.
    ''' </summary>
    Private mSize As UInt64
    Public Property Size() As UInt64
        Get
            Return Me.mSize
        End Get
        Set(value As UInt64)
            Me.mSize = value
        End Set
    End Property

    Private mStatus As String
    Public Property Status() As String
        Get
            Return Me.mStatus
        End Get
        Set(value As String)
            Me.mStatus = value
        End Set
    End Property

    Private mStatusInfo As UInt16
    Public Property StatusInfo() As UInt16
        Get
            Return Me.mStatusInfo
        End Get
        Set(value As UInt16)
            Me.mStatusInfo = value
        End Set
    End Property

    Private mSystemCreationClassName As String
    Public Property SystemCreationClassName() As String
        Get
            Return Me.mSystemCreationClassName
        End Get
        Set(value As String)
            Me.mSystemCreationClassName = value
        End Set
    End Property

    Private mSystemName As String
    Public Property SystemName() As String
        Get
            Return Me.mSystemName
        End Get
        Set(value As String)
            Me.mSystemName = value
        End Set
    End Property

    Private mTotalCylinders As UInt64
    Public Property TotalCylinders() As UInt64
        Get
            Return Me.mTotalCylinders
        End Get
        Set(value As UInt64)
            Me.mTotalCylinders = value
        End Set
    End Property

    Private mTotalHeads As UInt32
    Public Property TotalHeads() As UInt32
        Get
            Return Me.mTotalHeads
        End Get
        Set(value As UInt32)
            Me.mTotalHeads = value
        End Set
    End Property

    Private mTotalSectors As UInt64
    Public Property TotalSectors() As UInt64
        Get
            Return Me.mTotalSectors
        End Get
        Set(value As UInt64)
            Me.mTotalSectors = value
        End Set
    End Property

    Private mTotalTracks As UInt64
    Public Property TotalTracks() As UInt64
        Get
            Return Me.mTotalTracks
        End Get
        Set(value As UInt64)
            Me.mTotalTracks = value
        End Set
    End Property

    Private mTracksPerCylinder As UInt32
    Public Property TracksPerCylinder() As UInt32
        Get
            Return Me.mTracksPerCylinder
        End Get
        Set(value As UInt32)
            Me.mTracksPerCylinder = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Builds the label with String.Format, which prints a Nothing Caption as an empty string.
    ''' Index 2 with Caption "Disk A" gives "DISK 2: Disk A", and Index 0 with no Caption gives
    ''' "DISK 0: ". Because only Index and Caption are used, two instances that differ in DeviceID
    ''' or SerialNumber but share those two values render identically.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return String.Format("DISK {0}: {1}", Me.Index, Me.Caption)
    End Function

End Class
'Win32_DiskDrive
