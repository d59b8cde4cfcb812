Public Class DebugHelper

    ''' <summary>Dumps the data bytes received to disk in the specified folder.</summary>
    ''' <param name="folderName">The path to the folder to dump the data into.</param>
    ''' <param name="fileName">The desired file name to use.</param>
    ''' <param name="data">The data bytes.</param>
    Public Shared Sub DumpData(ByVal folderName As String, ByVal fileName As String, ByVal data As Byte())
        ' CreateDirectory also creates any missing parent folders. A file of the same name is
        ' overwritten.
        If Not IO.Directory.Exists(folderName) Then
            IO.Directory.CreateDirectory(folderName)
        End If

        IO.File.WriteAllBytes(IO.Path.Combine(folderName, fileName), data)
    End Sub

    ''' <summary>Dumps the data bytes received to disk in the specified folder.</summary>
    ''' <param name="folderName">The path to the folder to dump the data into.</param>
    ''' <param name="fileName">The desired file name to use.</param>
    ''' <param name="stream">The stream containing the data bytes.</param>
    Public Shared Sub DumpStream(ByVal folderName As String, ByVal fileName As String, ByVal stream As IO.Stream)
        If Not IO.Directory.Exists(folderName) Then
            IO.Directory.CreateDirectory(folderName)
        End If
        Dim filePath As String = IO.Path.Combine(folderName, fileName)
        ' Rewinding copies the whole stream whatever its current position. The stream must be
        ' seekable, and it is left at its end afterwards.
        stream.Seek(0, IO.SeekOrigin.Begin)
        Using fs As New IO.FileStream(filePath, IO.FileMode.Create, IO.FileAccess.Write)
            stream.CopyTo(fs)
        End Using
    End Sub

    ''' <summary>Appends the bytes read around the specified offset to a text file.</summary>
    ''' <param name="br">The reader to read the bytes from.</param>
    ''' <param name="offset">The offset the bytes are read around.</param>
    ''' <param name="count">The number of bytes to read before the offset.</param>
    ''' <param name="outFile">The path of the text file to append to.</param>
    Public Shared Sub DumpBytes(ByVal br As IO.BinaryReader, ByVal offset As Long, ByVal count As Integer, ByVal outFile As String)
        ' Reads count bytes before offset plus 4 at it. For example, offset 100 and count 8 read
        ' bytes 92 to 103. Offset must be at least count, since seeking before the start throws.
        ' Near the end of the stream fewer bytes come back.
        br.BaseStream.Seek(offset - count, IO.SeekOrigin.Begin)
        Dim line As String = BitConverter.ToString(br.ReadBytes(count + 4)).Replace("-"c, " "c) & ", " & offset
        Using sw As IO.StreamWriter = IO.File.AppendText(outFile)
            sw.WriteLine(line)
        End Using
    End Sub

    Public Shared Sub AppendText(ByVal text As String, ByVal filePath As String)
        Using sw As IO.StreamWriter = IO.File.AppendText(filePath)
            sw.WriteLine(text)
        End Using
    End Sub

    Public Shared Function PrintObject(ByVal obj As Object) As String
        If obj Is Nothing Then
            Return "[null]"
        Else
            ' Only public properties are listed. Each value is written in its string form, so a
            ' null value prints as an empty string.
            Dim properties As System.Reflection.PropertyInfo() = obj.GetType().GetProperties()
            Dim sb As New Text.StringBuilder
            sb.AppendLine(String.Format("[Object] - ""{0}""", obj))
            For Each prop As System.Reflection.PropertyInfo In properties
                ' Indexers such as List.Item or String.Chars need an index, so they are skipped.
                If prop.GetIndexParameters().Length = 0 Then
                    sb.AppendLine(String.Format("{0}: {1}", prop.Name, prop.GetValue(obj, Nothing)))
                End If
            Next prop
            Return sb.ToString()
        End If
    End Function

    ''' <summary>Generates a new log file name.</summary>
    ''' <returns>The name for the log file.</returns>
    Public Shared Function GetLogName() As String
        ' Names have one-second resolution, so two calls within the same second return the same
        ' name.
        Return String.Format("log_{0:ddMMyyyy_HHmmss}.txt", DateTime.Now)
    End Function

    ''' <summary>Generates a new error log file name.</summary>
    ''' <returns>The name for the error log file.</returns>
    Public Shared Function GetErrorLogName() As String
        Return String.Format("errorlog_{0:ddMMyyyy_HHmmss}.txt", DateTime.Now)
    End Function

End Class
