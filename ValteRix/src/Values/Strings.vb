Namespace Values
''' <summary>
''' The names and the shape of the settings file that <see cref="Configuration.XmlConfig"/> keeps:
''' a Company document element holding File/Settings/Setting elements, each with a Name and a Value.
''' </summary>
Friend NotInheritable Class Strings
    Public Const SoftwareSpace As String = "ValteRix"
    Public Const ConfigFile As String = "Settings.xml"
    ''' <summary>Formatted with the entry assembly's name and major version.</summary>
    Public Const VerTitle As String = "{0} v{1}"
    Public Const XmlHeader As String = "<?xml version=""1.0"" encoding=""utf-8""?>"
    Public Const XmlCompany As String = "<Company>"
    Public Const XmlProduct As String = "<!-- Product -->"
    Public Const XmlFile As String = "<File>"
    Public Const XmlEndFile As String = "</File>"
    Public Const XmlEndProduct As String = "<!-- /Product -->"
    Public Const XmlEndCompany As String = "</Company>"
    ''' <summary>Formatted with a key name; relative to the document element.</summary>
    Public Const XmlSearch As String = "File/Settings/Setting[@Name='{0}']"
    Public Const XmlSearchFileSettings As String = "File/Settings"
    Public Const XmlElementSetting As String = "Setting"
    Public Const XmlAttribName As String = "Name"
    Public Const XmlAttribValue As String = "Value"
End Class
End Namespace
