' Stand-in for Westwind.Utilities.Configuration, which is not to be had: a settings class whose
' public properties are read from and written to a section of an XML .config file.
Imports System.ComponentModel
Imports System.IO
Imports System.Xml

Namespace Westwind.Utilities.Configuration

    Public Interface IConfigurationProvider
        Sub Read(Config As AppConfiguration)
        Sub Write(Config As AppConfiguration)
    End Interface

    Public MustInherit Class AppConfiguration
        <Xml.Serialization.XmlIgnore> Public Property Provider As IConfigurationProvider

        Protected MustOverride Function OnCreateDefaultProvider(SectionName As String, ConfigData As Object) As IConfigurationProvider

        ''' <summary>
        ''' Reads the settings from the section named after the class, first writing the defaults
        ''' when there is no file. A file that cannot be read throws.
        ''' </summary>
        Public Sub Initialize()
            Provider = OnCreateDefaultProvider(Me.GetType().Name, Nothing)
            Provider.Read(Me)
        End Sub

        Public Sub Write()
            Provider.Write(Me)
        End Sub
    End Class

    ''' <summary>Keeps each public property as &lt;add key="…" value="…"/&gt; in one section of ConfigurationFile.</summary>
    Public Class ConfigurationFileConfigurationProvider(Of T As AppConfiguration)
        Implements IConfigurationProvider

        Public Property ConfigurationSection As String
        Public Property ConfigurationFile As String
        Public Property EncryptionKey As String
        Public Property PropertiesToEncrypt As String

        Private Shared Function Settings(Config As AppConfiguration) As IEnumerable(Of Reflection.PropertyInfo)
            Return Config.GetType().GetProperties().Where(Function(p) p.CanRead AndAlso p.CanWrite AndAlso p.Name <> "Provider")
        End Function

        Public Sub Read(Config As AppConfiguration) Implements IConfigurationProvider.Read
            If Not File.Exists(ConfigurationFile) Then
                Write(Config)
                Return
            End If
            Dim Doc As New XmlDocument
            Doc.Load(ConfigurationFile)
            For Each Setting In Settings(Config)
                Dim Entry = TryCast(Doc.SelectSingleNode(String.Format("/configuration/{0}/add[@key='{1}']", ConfigurationSection, Setting.Name)), XmlElement)
                If Entry IsNot Nothing Then
                    Setting.SetValue(Config, TypeDescriptor.GetConverter(Setting.PropertyType).ConvertFromInvariantString(Entry.GetAttribute("value")))
                End If
            Next
        End Sub

        Public Sub Write(Config As AppConfiguration) Implements IConfigurationProvider.Write
            Dim Doc As New XmlDocument
            Dim Section = Doc.AppendChild(Doc.CreateElement("configuration")).AppendChild(Doc.CreateElement(ConfigurationSection))
            For Each Setting In Settings(Config)
                Dim Entry = DirectCast(Section.AppendChild(Doc.CreateElement("add")), XmlElement)
                Entry.SetAttribute("key", Setting.Name)
                Entry.SetAttribute("value", TypeDescriptor.GetConverter(Setting.PropertyType).ConvertToInvariantString(Setting.GetValue(Config)))
            Next
            Doc.Save(ConfigurationFile)
        End Sub
    End Class

End Namespace
