Namespace Shell
    ''' <summary>
    ''' Class ids of the root folders that ItemIDListReader turns into paths.
    ''' </summary>
    Public NotInheritable Class ShellFolder
        Public Shared ReadOnly CLSIDMyComputer As New Guid("{20D04FE0-3AEA-1069-A2D8-08002B30309D}")
        Public Shared ReadOnly CLSIDNetworkComputersAndDevices As New Guid("{F02C1A0D-BE21-4350-88B0-7367FC96EF3C}")
        Public Shared ReadOnly CLSIDInternetExplorer As New Guid("{871C5380-42A0-1069-A2EA-08002B30309D}")
    End Class
End Namespace
