''' <summary>
''' Holds five identity strings for one disk drive under the same names as string properties on
''' Win32DiskDrive, each stored and returned as assigned with no checks. All of them start as
''' Nothing, and no code here copies values to or from Win32DiskDrive, so a caller must move them
''' property by property.
''' </summary>
Public Class Win32DiskDriveInfo
    Private mDeviceID As String
    Public Property DeviceID() As String
        Get
            Return Me.mDeviceID
        End Get
        Set(value As String)
            Me.mDeviceID = value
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

    Private mManufacturer As String
    Public Property Manufacturer() As String
        Get
            Return Me.mManufacturer
        End Get
        Set(value As String)
            Me.mManufacturer = value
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

    Private mSerialNumber As String
    Public Property SerialNumber() As String
        Get
            Return Me.mSerialNumber
        End Get
        Set(value As String)
            Me.mSerialNumber = value
        End Set
    End Property

End Class
