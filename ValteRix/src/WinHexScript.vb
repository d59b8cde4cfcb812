Imports System.Diagnostics.CodeAnalysis

''' <summary>Utility to integrate RENLAVO with the WinHex application.</summary>
Public Class WinHexScript
    Private _currentFile As String = String.Empty
    Private _currentOffset As Long
    Private _scriptFile As String = String.Empty
    Private ReadOnly _winHexPath As String = String.Empty

    Public Sub New()
        _winHexPath = GetWinHexPath()
    End Sub

    ''' <summary>Loads a file into the currently running WinHex application at the specified offset.</summary>
    ''' <param name="filePath">A <see cref="String"/> containing the path to a file to open.</param>
    ''' <param name="offset">A <see cref="Long"/> containing the offset of the file to jump to.</param>
    <SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId:="0")>
    Public Sub LoadFile(filePath As String, offset As Long)
        _currentFile = filePath
        _currentOffset = offset

        ExecuteScript(_currentFile, _currentOffset)
    End Sub

    ' Retrieves the path to WinHex, or an empty string if it cannot be found.
    Private Function GetWinHexPath() As String
        Dim winHex As String = "WinHex.exe"
        Dim winHexFolder As String = "X-Ways Software\WinHex"
        ' The x86 Program Files folder is checked before the native one, so a copy there wins when
        ' both exist.
        Dim winHexPath As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFilesX86), winHexFolder, winHex)

        If IO.File.Exists(winHexPath) Then
            Return winHexPath
        Else
            winHexPath = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles), winHexFolder, winHex)

            If IO.File.Exists(winHexPath) Then
                Return winHexPath
            Else
                ' With an empty path, Process.Start in ExecuteScript has no file name and throws,
                ' and LoadFile passes that exception on.
                Return String.Empty
            End If
        End If
    End Function

    ' Writes a WinHex script that opens the given path at the given offset and runs it in WinHex.
    Private Sub ExecuteScript(path As String, offset As Long)
        Try
            ' The empty file GetTempFileName creates is renamed with the extension, so the script
            ' is a new file, append mode starts it empty and no empty temp file is left behind.
            Dim tempFile As String = IO.Path.GetTempFileName
            _scriptFile = tempFile & ".whs"
            IO.File.Move(tempFile, _scriptFile)

            Using writer As New IO.StreamWriter(_scriptFile, True)
                writer.WriteLine("FileAddrDump.Open(""" & path & """)")
                writer.WriteLine("Offset.Set(" & offset & ")")
            End Using

            ' Process.Start does not wait for WinHex, so the script file has to remain after this
            ' returns. Its path is quoted because temp paths can contain spaces.
            Diagnostics.Process.Start(New Diagnostics.ProcessStartInfo() With {
                                      .WindowStyle = ProcessWindowStyle.Normal,
                                      .FileName = _winHexPath,
                                      .Arguments = """" & _scriptFile & """"})
        Catch
            Throw
        End Try
    End Sub
End Class
