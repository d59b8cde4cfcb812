Imports Xunit

Public Class DiskDriveTests
    <Fact>
    Public Sub ToStringShowsIndexAndCaption()
        Dim drive As New Win32DiskDrive With {.Caption = "Disk A", .Index = 1}
        Assert.Equal("DISK 1: Disk A", drive.ToString())
    End Sub
End Class
