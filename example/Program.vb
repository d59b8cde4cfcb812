Imports RENLAVO.Sources.Devices
Imports ValteRix.OLE

''' <summary>
''' Prints a disk drive record, then the directory entries of the compound file named on the
''' command line and, where it holds one, its SummaryInformation properties.
''' </summary>
Module Program
    Sub Main(args As String())
        Console.WriteLine(New Win32DiskDrive With {.Caption = "Example disk", .Index = 0}.ToString())

        Using file As New CompoundFile(args(0))
            For Each entry As DirectoryEntry In file.DirectoryEntries
                Console.WriteLine("{0}  {1}  {2}", entry.Name.Replace(ChrW(5), "\005"), entry.Type, entry.StreamLength)
            Next

            Dim summaryName As String = ChrW(5) & "SummaryInformation"
            If file.ContainsStream(summaryName) Then
                Dim store As New PropertySetStore()
                store.ReadFrom(file.GetStream(summaryName))
                For Each propertySet As PropertySet In store.PropertySets
                    For Each item As KeyValuePair(Of Integer, PropertyValue) In propertySet.Properties
                        Console.WriteLine("{0} = {1}", item.Key, item.Value.Data)
                    Next
                Next
            End If
        End Using
    End Sub
End Module
