Imports System.Configuration
Imports System.IO
Imports System.Security.Cryptography
Imports System.Xml.Linq

Namespace My

    ' Mono's own settings provider (6.8) saves an empty <userSettings /> and ignores the userSettings
    ' of the exe's config, so My.Settings keeps its values through UserConfigSettingsProvider.
    <SettingsProvider(GetType(UserConfigSettingsProvider))>
    Partial Friend NotInheritable Class MySettings
    End Class

    ''' <summary>
    ''' Keeps the user-scoped settings in the user's user.config, in the file and format that Mono's
    ''' provider reads: LocalApplicationData/company/exe_Url_(SHA-1 of the exe's file URL)/user.config.
    ''' A setting not saved there is read from the exe's config (userSettings or applicationSettings),
    ''' and then from its default value.
    ''' </summary>
    Friend Class UserConfigSettingsProvider
        Inherits SettingsProvider
        Implements IApplicationSettingsProvider

        Public Overrides Property ApplicationName As String = My.Application.Info.AssemblyName

        ' The values last handed to My.Settings, which it keeps and Reset puts back to the defaults.
        Private Handed As SettingsPropertyValueCollection

        Public Overrides Sub Initialize(ByVal Name As String, ByVal Config As Specialized.NameValueCollection)
            MyBase.Initialize(If(Name, "UserConfigSettingsProvider"), Config)
        End Sub

        Private Shared Function ExeConfig() As String
            Return AppDomain.CurrentDomain.SetupInformation.ConfigurationFile
        End Function

        Private Shared Function UserConfig() As String
            Dim Exe As String = ExeConfig().Substring(0, ExeConfig().Length - ".config".Length)
            Dim Hash() As Byte = SHA1.Create().ComputeHash(System.Text.Encoding.UTF8.GetBytes(New Uri(Exe).AbsoluteUri))
            Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), My.Application.Info.CompanyName,
                                Path.GetFileName(Exe) & "_Url_" & BitConverter.ToString(Hash).Replace("-", "").ToLowerInvariant(), "user.config")
        End Function

        ''' <summary>
        ''' The setting elements of one group in a config file's section; none where the file or the
        ''' group is missing.
        ''' </summary>
        Private Shared Function Settings(ByVal File As String, ByVal Section As String, ByVal Group As String) As IEnumerable(Of XElement)
            If Not IO.File.Exists(File) Then Return Enumerable.Empty(Of XElement)()
            Dim Found As XElement = XDocument.Load(File).Root.Element(Section)?.Element(Group)
            Return If(Found Is Nothing, Enumerable.Empty(Of XElement)(), Found.Elements("setting").ToList())
        End Function

        Private Shared Function IsUserScoped(ByVal P As SettingsProperty) As Boolean
            Return P.Attributes.ContainsKey(GetType(UserScopedSettingAttribute))
        End Function

        Public Overrides Function GetPropertyValues(ByVal Context As SettingsContext, ByVal Properties As SettingsPropertyCollection) As SettingsPropertyValueCollection
            Dim Values As New SettingsPropertyValueCollection
            Dim Group As String = CStr(Context("GroupName"))
            Dim UserValues As IEnumerable(Of XElement) = Settings(UserConfig(), "userSettings", Group).Concat(Settings(ExeConfig(), "userSettings", Group))
            Dim ApplicationValues As IEnumerable(Of XElement) = Settings(ExeConfig(), "applicationSettings", Group)
            For Each P As SettingsProperty In Properties
                Dim Value As New SettingsPropertyValue(P)
                Dim Saved As XElement = If(IsUserScoped(P), UserValues, ApplicationValues).FirstOrDefault(Function(S) S.@name = P.Name)
                If Saved IsNot Nothing Then
                    Value.SerializedValue = Saved.Element("value").Value
                    Value.IsDirty = False
                End If
                Values.Add(Value)
            Next
            Handed = Values
            Return Values
        End Function

        Public Overrides Sub SetPropertyValues(ByVal Context As SettingsContext, ByVal Values As SettingsPropertyValueCollection)
            Dim File As String = UserConfig()
            Dim Doc As XDocument = If(IO.File.Exists(File), XDocument.Load(File), New XDocument(New XElement("configuration")))
            If Doc.Root.Element("userSettings") Is Nothing Then Doc.Root.Add(New XElement("userSettings"))
            Dim Group As XElement = Doc.Root.Element("userSettings").Element(CStr(Context("GroupName")))
            If Group Is Nothing Then
                Group = New XElement(CStr(Context("GroupName")))
                Doc.Root.Element("userSettings").Add(Group)
            End If
            For Each Value As SettingsPropertyValue In Values
                ' A value never read nor set has nothing to keep.
                If IsUserScoped(Value.Property) AndAlso Value.SerializedValue IsNot Nothing Then
                    Group.Elements("setting").Where(Function(S) S.@name = Value.Name).Remove()
                    Group.Add(New XElement("setting", New XAttribute("name", Value.Name), New XAttribute("serializeAs", Value.Property.SerializeAs),
                                           New XElement("value", Value.SerializedValue)))
                End If
            Next
            Directory.CreateDirectory(Path.GetDirectoryName(File))
            Doc.Save(File)
        End Sub

        ''' <summary>
        ''' My.Settings.Reset: drops the saved values and puts the ones My.Settings holds back to the
        ''' defaults, which Mono's Reset saves again right after.
        ''' </summary>
        Public Sub Reset(ByVal Context As SettingsContext) Implements IApplicationSettingsProvider.Reset
            IO.File.Delete(UserConfig())
            Dim Held As SettingsPropertyValueCollection = Handed
            If Held Is Nothing Then Return
            Dim Properties As New SettingsPropertyCollection
            For Each Value As SettingsPropertyValue In Held
                Properties.Add(Value.Property)
            Next
            For Each Value As SettingsPropertyValue In GetPropertyValues(Context, Properties)
                Held(Value.Name).PropertyValue = Value.PropertyValue
            Next
        End Sub

        Public Sub Upgrade(ByVal Context As SettingsContext, ByVal Properties As SettingsPropertyCollection) Implements IApplicationSettingsProvider.Upgrade
        End Sub

        Public Function GetPreviousVersion(ByVal Context As SettingsContext, ByVal P As SettingsProperty) As SettingsPropertyValue Implements IApplicationSettingsProvider.GetPreviousVersion
            Return New SettingsPropertyValue(P)
        End Function

    End Class

End Namespace
