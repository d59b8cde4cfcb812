Imports System.IO
Imports System.Xml
Imports ValteRix
Imports ValteRix.Configuration
Imports Xunit

' Each test points HOME (and so the application data folder) at a fresh temp folder; tests that
' change environment variables or the working folder share this collection and never run in parallel.
<Collection("Environment")>
Public Class SettingsTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit makes a new instance for each test, so each test gets its own home folder.
    ''' </summary>
    Private ReadOnly home As String = Directory.CreateTempSubdirectory().FullName
    Private ReadOnly savedHome As String = Environment.GetEnvironmentVariable("HOME")
    Private ReadOnly savedXdg As String = Environment.GetEnvironmentVariable("XDG_CONFIG_HOME")

    Public Sub New()
        ' The application data folder ($HOME/.config) is only used when it exists.
        Directory.CreateDirectory(Path.Combine(home, ".config"))
        Environment.SetEnvironmentVariable("HOME", home)
        ' With XDG_CONFIG_HOME cleared, .NET on Linux takes the application data folder from HOME,
        ' so the settings land under the temp folder.
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Nothing)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.SetEnvironmentVariable("HOME", savedHome)
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", savedXdg)
        ' The recursive delete removes the settings file along with the folder.
        Directory.Delete(home, True)
    End Sub

    <Fact>
    Public Sub SettingsWrittenByOneConfigAreReadByAnother()
        Dim first As New XmlConfig()
        first.SetValue("Name", "Bob")
        ' The second write to the same key replaces the first; only "Alice" is read back.
        first.SetValue("Name", "Alice")
        first.SetValue("Count", -42)
        first.SetValue("Enabled", True)
        first.SetValue("Big", UInt64.MaxValue)

        ' A new instance sees the values, so each SetValue must reach the file right away.
        Dim second As New XmlConfig()
        Assert.StartsWith(home, second.FilePath)
        Assert.Equal("Alice", second.GetString("Name"))
        Assert.Equal(-42, second.GetInt32("Count"))
        Assert.True(second.GetBoolean("Enabled"))
        Assert.Equal(UInt64.MaxValue, second.GetUInt64("Big"))
    End Sub

    <Fact>
    Public Sub MissingOrUnparsableValuesGiveTheDefaultAndStoreIt()
        Dim first As New XmlConfig()
        Assert.True(first.FirstRun)
        ' The default returned for a missing key is also stored; the second instance reads it back
        ' as the text "7".
        Assert.Equal(7L, first.GetInt64("Missing", 7))
        first.SetValue("Count", "not a number")
        ' Text that will not parse gives the default, and the default then replaces the stored
        ' text with "5".
        Assert.Equal(5UI, first.GetUInt32("Count", 5))

        Dim second As New XmlConfig()
        ' FirstRun is False here because the first instance already created the settings file.
        Assert.False(second.FirstRun)
        Assert.Equal("7", second.GetString("Missing", "other"))
        Assert.Equal("5", second.GetString("Count"))
    End Sub

    <Fact>
    Public Sub MalformedFileIsMadeAnew()
        Dim config As New XmlConfig()
        ' The file is overwritten with broken XML. The next read must recover, and the Load below
        ' shows the file it leaves is well-formed again.
        File.WriteAllText(config.FilePath, "<Company><File>")
        Assert.Equal("fresh", config.GetString("Key", "fresh"))
        Dim document As New XmlDocument()
        document.Load(config.FilePath)
        Assert.Equal("fresh", New XmlConfig().GetString("Key"))
    End Sub

    <Fact>
    Public Sub LoadFileStartsWinHexWithFileAndOffset()
        Dim target As String = Path.Combine(home, "data.bin")
        File.WriteAllBytes(target, Enumerable.Range(0, 32).Select(Function(i) CByte(i)).ToArray())
        ' On Unix the backslash is an ordinary file-name character, so this is one folder directly
        ' under home.
        Dim folder As String = Path.Combine(home, "X-Ways Software\WinHex")
        Dim saved As String = Environment.CurrentDirectory
        Try
            Environment.CurrentDirectory = home
            ' Before the executable exists, LoadFile throws InvalidOperationException rather than
            ' starting anything.
            Assert.Throws(Of InvalidOperationException)(Sub() Call New WinHexScript().LoadFile(target, 16))
            Directory.CreateDirectory(folder)
            File.Copy(FindStandIn(), Path.Combine(folder, "WinHex.exe"))
            Call New WinHexScript().LoadFile(target, 16)
        Finally
            Environment.CurrentDirectory = saved
        End Try

        ' The stand-in runs on its own; wait for the report it writes beside itself.
        Dim report As String = String.Empty
        ' Up to 100 tries of 100 ms, about ten seconds. Byte i of the file holds i, so the four
        ' bytes at offset 16 are 10 11 12 13 in hex.
        For attempt As Integer = 1 To 100
            If File.Exists(Path.Combine(folder, "WinHex.log")) Then report = File.ReadAllText(Path.Combine(folder, "WinHex.log"))
            If report.Contains("10 11 12 13") Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Assert.Contains("File: " & target, report)
        Assert.Contains("Offset: 16", report)
        Assert.Contains("10 11 12 13", report)
    End Sub

    Private Shared Function FindStandIn() As String
        Dim folder As DirectoryInfo = New DirectoryInfo(AppContext.BaseDirectory)
        ' Walks up from the build output folder until a parent holds stubs/WinHex/WinHex.exe.
        Do Until File.Exists(Path.Combine(folder.FullName, "stubs", "WinHex", "WinHex.exe"))
            folder = folder.Parent
        Loop
        Return Path.Combine(folder.FullName, "stubs", "WinHex", "WinHex.exe")
    End Function
End Class
