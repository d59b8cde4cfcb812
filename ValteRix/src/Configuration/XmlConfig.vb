Option Explicit On
Option Infer Off

Imports System.IO
Imports System.Reflection
Imports System.Text
Imports System.Xml

Imports Microsoft.VisualBasic.CompilerServices

Imports Resources = ValteRix.Values.Strings

Namespace Configuration
Public Class XmlConfig

    Private m_filePath As String = String.Empty
    Private m_product As String = String.Empty
    Private m_firstRun As Boolean = False

    Public Sub New()
        SetDocument()
    End Sub

    ' Public Properties
    Public ReadOnly Property Company As String
        Get
            Return Resources.SoftwareSpace
        End Get
    End Property

    Public ReadOnly Property FilePath As String
        Get
            Return m_filePath
        End Get
    End Property

    Public ReadOnly Property Product As String
        Get
            Return m_product
        End Get
    End Property

    Public ReadOnly Property FirstRun As Boolean
        Get
            Return m_firstRun
        End Get
    End Property

    ' Public Methods
    Public Function GetBoolean(ByVal keyName As String) As Boolean
        Return GetBoolean(keyName, False)
    End Function

    Public Function GetBoolean(ByVal keyName As String, ByVal defaultValue As Boolean) As Boolean
        'if the value isn't set, set the default value
        If GetValue(keyName) Is Nothing Then
            SetValue(keyName, defaultValue)
            Return defaultValue
        End If

        'if the value doesn't parse, set the default value
        Dim result As Boolean
        If Boolean.TryParse(GetValue(keyName), result) Then
            Return result
        Else
            SetValue(keyName, defaultValue)
            Return defaultValue
        End If
    End Function

    Public Function GetInt32(ByVal keyName As String) As Int32
        Return GetInt32(keyName, 0)
    End Function

    Public Function GetInt32(ByVal keyName As String, ByVal defaultValue As Int32) As Int32
        'if the value isn't set, set the default value
        If GetValue(keyName) Is Nothing Then
            SetValue(keyName, defaultValue)
            Return defaultValue
        End If

        'if the value doesn't parse, set the default value
        Dim result As Int32
        If Int32.TryParse(GetValue(keyName), result) Then
            Return result
        Else
            SetValue(keyName, defaultValue)
            Return defaultValue
        End If
    End Function

    Public Function GetInt64(ByVal keyName As String) As Int64
        Return GetInt64(keyName, 0)
    End Function

    Public Function GetInt64(ByVal keyName As String, ByVal defaultValue As Int64) As Int64
        'if the value isn't set, set the default value
        If GetValue(keyName) Is Nothing Then
            SetValue(keyName, defaultValue)
            Return defaultValue
        End If

        'if the value doesn't parse, set the default value
        Dim result As Int64
        If Int64.TryParse(GetValue(keyName), result) Then
            Return result
        Else
            SetValue(keyName, defaultValue)
            Return defaultValue
        End If
    End Function

    Public Function GetString(ByVal keyName As String) As String
        Return GetString(keyName, String.Empty)
    End Function

    Public Function GetString(ByVal keyName As String, ByVal defaultValue As String) As String
        Dim result As String = GetValue(keyName)

        'if the value isn't set, set the default value
        If result Is Nothing Then
            SetValue(keyName, defaultValue)
            Return defaultValue
        End If

        'the value isn't nothing, so we can return it
        Return result
    End Function

    Public Function GetUInt32(ByVal keyName As String) As UInt32
        Return GetUInt32(keyName, 0)
    End Function

    Public Function GetUInt32(ByVal keyName As String, ByVal defaultValue As UInt32) As UInt32
        'if the value isn't set, set the default value
        If GetValue(keyName) Is Nothing Then
            SetValue(keyName, defaultValue)
            Return defaultValue
        End If

        'if the value doesn't parse, set the default value
        Dim result As UInt32
        If UInt32.TryParse(GetValue(keyName), result) Then
            Return result
        Else
            SetValue(keyName, defaultValue)
            Return defaultValue
        End If
    End Function

    Public Function GetUInt64(ByVal keyName As String) As UInt64
        Return GetUInt64(keyName, 0)
    End Function

    Public Function GetUInt64(ByVal keyName As String, ByVal defaultValue As UInt64) As UInt64
        'if the value isn't set, set the default value
        If GetValue(keyName) Is Nothing Then
            SetValue(keyName, defaultValue)
            Return defaultValue
        End If

        'if the value doesn't parse, set the default value
        Dim result As UInt64
        If UInt64.TryParse(GetValue(keyName), result) Then
            Return result
        Else
            SetValue(keyName, defaultValue)
            Return defaultValue
        End If
    End Function

    Public Sub SetValue(ByVal keyName As String, ByVal value As Object)
        WriteValue(keyName, Convert.ToString(value))
    End Sub

    ' Private Methods
    Private Sub CreateFile(ByVal fileName As String)
        Dim fullPath As String
        Try
            fullPath = Path.GetDirectoryName(fileName)

            If Not Directory.Exists(fullPath) Then
                Directory.CreateDirectory(fullPath)
            End If

            Using sw As New StreamWriter(fileName, False, Encoding.UTF8)
                sw.WriteLine(Resources.XmlHeader)
                sw.WriteLine(Resources.XmlCompany)
                sw.WriteLine(Resources.XmlProduct)
                sw.WriteLine(Resources.XmlFile)
                sw.WriteLine(Resources.XmlEndFile)
                sw.WriteLine(Resources.XmlEndProduct)
                sw.WriteLine(Resources.XmlEndCompany)
            End Using

        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Function SetForUserData() As String
        m_product = String.Format(Resources.VerTitle, _
               Assembly.GetEntryAssembly().GetName().Name, _
               Assembly.GetEntryAssembly().GetName().Version.Major)

        Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), Resources.SoftwareSpace, m_product, Resources.ConfigFile)
    End Function

    Private Function GetValue(ByVal keyName As String) As String
        SetDocument()

        Try
            ' create the XmlDocument
            Dim document As XmlDocument = New XmlDocument()

            ' open the filestream
            Using fs As New FileStream(FilePath, FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite)
                document.Load(fs)
            End Using

            ' find the Settings node with this keyName
            Dim node As XmlNode = document.DocumentElement.SelectSingleNode( _
                                        String.Format(Resources.XmlSearch, keyName))

            If node IsNot Nothing Then
                Return node.Attributes.GetNamedItem(Resources.XmlAttribValue).Value
            End If
            Return Nothing

        Catch xmle As XmlException
            ' We get here only if there is a problem reading the XmlDocument.
            ' Therefore, we can assume that an error in the Xml markup.
            ' We don't want to blow up the app, so lets just create a new file.
            DeleteFile()

        Catch
            Throw
        End Try

        Return Nothing
    End Function

    Private Sub DeleteFile()
        Try
            File.Delete(FilePath)

            'create a new file
            SetDocument()

        Catch
            Throw
        End Try
    End Sub

    Private Sub WriteValue(ByVal keyName As String, ByVal value As String)
        SetDocument()

        Dim document As XmlDocument = New XmlDocument()
        Dim node As XmlElement

        Try
            ' open the filestream
            Using fs As New FileStream(FilePath, FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite)
                document.Load(fs)
            End Using

            node = CType(document.DocumentElement.SelectSingleNode( _
                                            String.Format(Resources.XmlSearch, keyName)), XmlElement)

            If node IsNot Nothing Then
                ' Setting node
                node.Attributes.GetNamedItem(Resources.XmlAttribValue).Value = value
            Else
                ' Creating node
                node = document.CreateElement(Resources.XmlElementSetting)

                ' append the Attributes and set the values
                node.SetAttribute(Resources.XmlAttribName, keyName)
                node.SetAttribute(Resources.XmlAttribValue, value)

                'append to the working node
                Dim settings As XmlNode = document.DocumentElement.SelectSingleNode(Resources.XmlSearchFileSettings)

                If settings Is Nothing Then
                    settings = document.DocumentElement.SelectSingleNode("File")
                    settings.AppendChild(document.CreateElement("Settings"))
                    settings = document.DocumentElement.SelectSingleNode(Resources.XmlSearchFileSettings)
                End If
                settings.AppendChild(node)
            End If

            ' save the Xml document
            document.Save(FilePath)

        Catch xmle As XmlException
            ' We get here only if there is a problem reading the XmlDocument.
            ' Therefore, we can assume that an error in the Xml markup.
            ' We don't want to blow up the app, so lets just create a new file and write the value to it.
            DeleteFile()
            WriteValue(keyName, value)

        Catch ioe As IOException
            Throw

        Catch
            Throw

        End Try
    End Sub

    Private Sub SetDocument()
        Try
            If String.IsNullOrEmpty(m_filePath) Then _
                m_filePath = SetForUserData()

            If Not File.Exists(FilePath) Then
                m_firstRun = True
                CreateFile(FilePath)
            End If

        Catch
            Throw
        End Try
    End Sub

End Class
End Namespace
