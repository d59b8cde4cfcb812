Imports ValteRix.OLE

Module Program
    Sub Main(args As String())
        Dim drive As New Win32DiskDrive With {.Caption = "Example disk", .Index = 0}
        Console.WriteLine(drive.ToString())
    End Sub
End Module
