Public Class Win32DiskDriveToDiskPartition
    'This is an intermediate class for making Many-to-Many relationships. It is an associative entity.

    Private mAntecedent As String
    ''' <summary>
    ''' Both ends are stored as plain strings. Nothing here checks that they name an existing drive
    ''' or partition.
    ''' </summary>
    Public Property Antecedent() As String
        Get
            Return Me.mAntecedent
        End Get
        Set(value As String)
            Me.mAntecedent = value
        End Set
    End Property

    Private mDependent As String
    Public Property Dependent() As String
        Get
            Return Me.mDependent
        End Get
        Set(value As String)
            Me.mDependent = value
        End Set
    End Property

End Class
'Win32_DiskDriveToDiskPartition
