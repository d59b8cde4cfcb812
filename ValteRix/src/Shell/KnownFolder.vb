Imports System.Collections.Generic
Imports System.Reflection
Imports ValteRix.Attributes

Namespace Shell
  ''' <summary>
  ''' Represents a list of well-known folder guids.
  ''' </summary>
  Public NotInheritable Class KnownFolder

#Region "Private Fields"

    ''' <summary>
    ''' Maps each Guid to its display name. It is filled once by the shared constructor before any
    ''' shared member of the class is used, and read by GetDisplayName and Folders. Values are not
    ''' unique: Documents and DocumentsLibrary both map to "Documents", and ProgramFiles,
    ''' ProgramFilesX64 and ProgramFilesX86 all map to "Program Files". A display name therefore
    ''' cannot be turned back into a single id.
    ''' </summary>
    Private Shared ReadOnly _folders As Dictionary(Of Guid, String)

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Builds the map from every public shared Guid field. Each field must carry a
    ''' DisplayNameAttribute, and no two may share a Guid, or the type initializer throws.
    ''' </summary>
    Shared Sub New()
      ' Shared field initializers run in textual order before this body. By the time the loop
      ' below reads the Guid fields, each already holds its parsed value.
      KnownFolder._folders = New Dictionary(Of Guid, String)()
      ' Public plus Static returns only public shared fields, so the private _folders map is never
      ' visited. The class derives directly from Object, which declares no public shared fields,
      ' so only this class's own fields are scanned.
      For Each fieldInfo As FieldInfo In GetType(KnownFolder).GetFields(BindingFlags.Public Or BindingFlags.Static)
        ' Fields of any other type are passed over. A public shared non-Guid field could be added
        ' without an attribute and would not appear in the map.
        If fieldInfo.FieldType Is GetType(Guid) Then
          ' A shared field is read with a Nothing target, and the boxed value is unboxed back to
          ' Guid.
          Dim folderId As Guid = CType(fieldInfo.GetValue(Nothing), Guid)
          ' This is the DisplayNameAttribute from the ValteRix.Attributes import, looked up by its
          ' exact type on this one field.
          Dim displayNameAttribute As DisplayNameAttribute = CType(fieldInfo.GetCustomAttribute(GetType(DisplayNameAttribute)), DisplayNameAttribute)
          ' Only the key must be unique, so repeated display names are accepted. An exception
          ' thrown here surfaces as a TypeInitializationException, and .NET keeps rethrowing it on
          ' every later use of KnownFolder for the life of the application domain.
          KnownFolder._folders.Add(folderId, displayNameAttribute.Name)
        End If
      Next
    End Sub

#End Region

#Region "Public Fields"

    ''' <summary>
    ''' The documented KNOWNFOLDERID values, named without their FOLDERID_ prefix.
    ''' </summary>
    <DisplayName("Account Pictures")> Public Shared ReadOnly AccountPictures As New Guid("{008CA0B1-55B4-4C56-B8A8-4DE4B299D3BE}")
    ''' <summary>
    ''' Each New Guid parses its string when the type initializer runs. A malformed string throws
    ''' FormatException there, which makes the whole class unusable rather than only this field. The
    ''' display text is independent of the field name: AddNewPrograms below shows "Get Programs".
    ''' </summary>
    <DisplayName("Get Programs")> Public Shared ReadOnly AddNewPrograms As New Guid("{DE61D971-5EBC-4F02-A3A9-6C82895E5C04}")
    <DisplayName("Administrative Tools")> Public Shared ReadOnly AdminTools As New Guid("{724EF170-A42D-4FEF-9F26-B60E846FBA4F}")
    <DisplayName("AppMods")> Public Shared ReadOnly AllAppMods As New Guid("{7AD67899-66AF-43BA-9156-6AAD42E6C596}")
    <DisplayName("Captures")> Public Shared ReadOnly AppCaptures As New Guid("{EDC0FE71-98D8-4F4A-B920-C8DC133CB165}")
    <DisplayName("AppDataDesktop")> Public Shared ReadOnly AppDataDesktop As New Guid("{B2C5E279-7ADD-439F-B28C-C41FE1BBF672}")
    <DisplayName("AppDataDocuments")> Public Shared ReadOnly AppDataDocuments As New Guid("{7BE16610-1F7F-44AC-BFF0-83E15F2FFCA1}")
    <DisplayName("AppDataFavorites")> Public Shared ReadOnly AppDataFavorites As New Guid("{7CFBEFBC-DE1F-45AA-B843-A542AC536CC9}")
    <DisplayName("AppDataProgramData")> Public Shared ReadOnly AppDataProgramData As New Guid("{559D40A3-A036-40FA-AF61-84CB430A4D34}")
    <DisplayName("Application Shortcuts")> Public Shared ReadOnly ApplicationShortcuts As New Guid("{A3918781-E5F2-4890-B3D9-A7E54332328C}")
    <DisplayName("Applications")> Public Shared ReadOnly AppsFolder As New Guid("{1E87508D-89C2-42F0-8A7E-645A0F50CA58}")
    <DisplayName("Installed Updates")> Public Shared ReadOnly AppUpdates As New Guid("{A305CE99-F527-492B-8B1A-7E76FA98D6E4}")
    <DisplayName("Camera Roll")> Public Shared ReadOnly CameraRoll As New Guid("{AB5FB87B-7CE2-4F83-915D-550846C9537B}")
    <DisplayName("CameraRollLibrary")> Public Shared ReadOnly CameraRollLibrary As New Guid("{2B20DF75-1EDA-4039-8097-38798227D5B7}")
    <DisplayName("Temporary Burn Folder")> Public Shared ReadOnly CDBurning As New Guid("{9E52AB10-F80D-49DF-ACB8-4330F5687855}")
    <DisplayName("Programs and Features")> Public Shared ReadOnly ChangeRemovePrograms As New Guid("{DF7266AC-9274-4867-8D55-3BD661DE872D}")
    ''' <summary>
    ''' This field shares "Administrative Tools" with AdminTools. Both stay in the map because their
    ''' keys differ, and GetDisplayName returns the same text for either id.
    ''' </summary>
    <DisplayName("Administrative Tools")> Public Shared ReadOnly CommonAdminTools As New Guid("{D0384E7D-BAC3-4797-8F14-CBA229B392B5}")
    <DisplayName("OEM Links")> Public Shared ReadOnly CommonOEMLinks As New Guid("{C1BAE2D0-10DF-4334-BEDD-7AA20B227A9D}")
    <DisplayName("Programs")> Public Shared ReadOnly CommonPrograms As New Guid("{0139D44E-6AFE-49F2-8690-3DAFCAE6FFB8}")
    <DisplayName("Start Menu")> Public Shared ReadOnly CommonStartMenu As New Guid("{A4115719-D62E-491D-AA7C-E74B8BE3B067}")
    <DisplayName("Common Start Menu Places")> Public Shared ReadOnly CommonStartMenuPlaces As New Guid("{A440879F-87A0-4F7D-B700-0207B966194A}")
    <DisplayName("Startup")> Public Shared ReadOnly CommonStartup As New Guid("{82A5EA35-D9CD-47C5-9629-E15D2F714E6E}")
    <DisplayName("Templates")> Public Shared ReadOnly CommonTemplates As New Guid("{B94237E7-57AC-4347-9151-B08C6C32D1F7}")
    <DisplayName("Computer")> Public Shared ReadOnly ComputerFolder As New Guid("{0AC0837C-BBF8-452A-850D-79D08E667CA7}")
    <DisplayName("Conflicts")> Public Shared ReadOnly ConflictFolder As New Guid("{4BFEFB45-347D-4006-A5BE-AC0CB0567192}")
    <DisplayName("Network Connections")> Public Shared ReadOnly ConnectionsFolder As New Guid("{6F0CD92B-2E97-45D1-88FF-B0D186B8DEDD}")
    <DisplayName("Contacts")> Public Shared ReadOnly Contacts As New Guid("{56784854-C6CB-462B-8169-88E350ACB882}")
    <DisplayName("Control Panel")> Public Shared ReadOnly ControlPanelFolder As New Guid("{82A74AEB-AEB4-465C-A014-D097EE346D63}")
    <DisplayName("Cookies")> Public Shared ReadOnly Cookies As New Guid("{2B0F765D-C0E9-4171-908E-08A611B84FF6}")
    <DisplayName("CurrentAppMods")> Public Shared ReadOnly CurrentAppMods As New Guid("{3DB40B20-2A30-4DBE-917E-771DD21DD099}")
    <DisplayName("Desktop")> Public Shared ReadOnly Desktop As New Guid("{B4BFCC3A-DB2C-424C-B029-7FE99A87C641}")
    <DisplayName("Development Files")> Public Shared ReadOnly DevelopmentFiles As New Guid("{DBE8E08E-3053-4BBC-B183-2A7B2B191E59}")
    <DisplayName("ThisDeviceFolder")> Public Shared ReadOnly Device As New Guid("{1C2AC1DC-4358-4B6C-9733-AF21156576F0}")
    <DisplayName("DeviceMetadataStore")> Public Shared ReadOnly DeviceMetadataStore As New Guid("{5CE4A5E9-E4EB-479D-B89F-130C02886155}")
    <DisplayName("Documents")> Public Shared ReadOnly Documents As New Guid("{FDD39AD0-238F-46AF-ADB4-6C85480369C7}")
    ''' <summary>
    ''' This field's text matches Documents, so a caller cannot tell the plain folder from the
    ''' library by display name alone. The same holds for the Music, Pictures and Videos pairs
    ''' below.
    ''' </summary>
    <DisplayName("Documents")> Public Shared ReadOnly DocumentsLibrary As New Guid("{7B0DB17D-9CD2-4A93-9733-46CC89022E7C}")
    <DisplayName("Downloads")> Public Shared ReadOnly Downloads As New Guid("{374DE290-123F-4565-9164-39C4925E467B}")
    <DisplayName("Favorites")> Public Shared ReadOnly Favorites As New Guid("{1777F761-68AD-4D8A-87BD-30B759FA33DD}")
    <DisplayName("Fonts")> Public Shared ReadOnly Fonts As New Guid("{FD228CB7-AE11-4AE3-864C-16F3910AB8FE}")
    <DisplayName("Games")> Public Shared ReadOnly Games As New Guid("{CAC52C1A-B53D-4EDC-92D7-6B2E8AC19434}")
    <DisplayName("GameExplorer")> Public Shared ReadOnly GameTasks As New Guid("{054FAE61-4DD8-4787-80B6-090220C4B700}")
    <DisplayName("History")> Public Shared ReadOnly History As New Guid("{D9DC8A3B-B784-432E-A781-5A1130A75963}")
    <DisplayName("Homegroup")> Public Shared ReadOnly HomeGroup As New Guid("{52528A6B-B9E3-4ADD-B60D-588C2DBA842D}")
    ''' <summary>
    ''' "%USERNAME%" is stored and returned as literal text. Nothing in this class expands it, and
    ''' Profile below carries the same text.
    ''' </summary>
    <DisplayName("%USERNAME%")> Public Shared ReadOnly HomeGroupCurrentUser As New Guid("{9B74B6A3-0DFD-4F11-9E78-5F7800F2E772}")
    <DisplayName("ImplicitAppShortcuts")> Public Shared ReadOnly ImplicitAppShortcuts As New Guid("{BCB5256F-79F6-4CEE-B725-DC34E402FD46}")
    <DisplayName("Temporary Internet Files")> Public Shared ReadOnly InternetCache As New Guid("{352481E8-33BE-4251-BA85-6007CAEDCF9D}")
    <DisplayName("The Internet")> Public Shared ReadOnly InternetFolder As New Guid("{4D9F7874-4E0C-4904-967B-40B0D20C3E4B}")
    <DisplayName("Libraries")> Public Shared ReadOnly Libraries As New Guid("{1B3EA5DC-B587-4786-B4EF-BD1DC332AEAE}")
    <DisplayName("Links")> Public Shared ReadOnly Links As New Guid("{BFB9D5E0-C6A9-404C-B2B2-AE6DB6AF4968}")
    <DisplayName("Local")> Public Shared ReadOnly LocalAppData As New Guid("{F1B32785-6FBA-4FCF-9D55-7B8E7F157091}")
    <DisplayName("LocalLow")> Public Shared ReadOnly LocalAppDataLow As New Guid("{A520A1A4-1780-4FF6-BD18-167343C5AF16}")
    <DisplayName("Local Documents")> Public Shared ReadOnly LocalDocuments As New Guid("{F42EE2D3-909F-4907-8871-4C22FC0BF756}")
    <DisplayName("Local Downloads")> Public Shared ReadOnly LocalDownloads As New Guid("{7D83EE9B-2244-4E70-B1F5-5393042AF1E4}")
    <DisplayName("LocalizedResourcesDir")> Public Shared ReadOnly LocalizedResourcesDir As New Guid("{2A00375E-224C-49DE-B8D1-440DF7EF3DDC}")
    <DisplayName("Local Music")> Public Shared ReadOnly LocalMusic As New Guid("{A0C69A99-21C8-4671-8703-7934162FCF1D}")
    <DisplayName("Local Pictures")> Public Shared ReadOnly LocalPictures As New Guid("{0DDD015D-B06C-45D5-8C4C-F59713854639}")
    <DisplayName("LocalStorage")> Public Shared ReadOnly LocalStorage As New Guid("{B3EB08D3-A1F3-496B-865A-42B536CDA0EC}")
    <DisplayName("Local Videos")> Public Shared ReadOnly LocalVideos As New Guid("{35286A68-3C57-41A1-BBB1-0EAE73D76C95}")
    <DisplayName("Music")> Public Shared ReadOnly Music As New Guid("{4BD8D571-6D19-48D3-BE97-422220080E43}")
    <DisplayName("Music")> Public Shared ReadOnly MusicLibrary As New Guid("{2112AB0A-C86A-4FFE-A368-0DE96E47012E}")
    <DisplayName("Network Shortcuts")> Public Shared ReadOnly NetHood As New Guid("{C5ABBF53-E17F-4121-8900-86626FC2C973}")
    <DisplayName("Network")> Public Shared ReadOnly NetworkFolder As New Guid("{D20BEEC4-5CA8-4905-AE3B-BF251EA09B53}")
    <DisplayName("3D Objects")> Public Shared ReadOnly Objects3D As New Guid("{31C0DD25-9439-4F12-BF41-7FF4EDA38722}")
    <DisplayName("Original Images")> Public Shared ReadOnly OriginalImages As New Guid("{2C36C0AA-5812-4B87-BFD0-4CD0DFB19B39}")
    <DisplayName("Slide Shows")> Public Shared ReadOnly PhotoAlbums As New Guid("{69D2CF90-FC33-4FB7-9A0C-EBB0F0FCB43C}")
    <DisplayName("Pictures")> Public Shared ReadOnly Pictures As New Guid("{33E28130-4E1E-4676-835A-98395C3BC3BB}")
    <DisplayName("Pictures")> Public Shared ReadOnly PicturesLibrary As New Guid("{A990AE9F-A03B-4E80-94BC-9912D7504104}")
    <DisplayName("Playlists")> Public Shared ReadOnly Playlists As New Guid("{DE92C1C7-837F-4F69-A3BB-86E631204A23}")
    <DisplayName("Printers")> Public Shared ReadOnly PrintersFolder As New Guid("{76FC4E2D-D6AD-4519-A663-37BD56068185}")
    <DisplayName("Printer Shortcuts")> Public Shared ReadOnly PrintHood As New Guid("{9274BD8D-CFD1-41C3-B35E-B13F55A758F4}")
    <DisplayName("%USERNAME%")> Public Shared ReadOnly Profile As New Guid("{5E6C858F-0E22-4760-9AFE-EA3317B67173}")
    <DisplayName("ProgramData")> Public Shared ReadOnly ProgramData As New Guid("{62AB5D82-FDC1-4DC3-A9DD-070D1D495D97}")
    <DisplayName("Program Files")> Public Shared ReadOnly ProgramFiles As New Guid("{905E63B6-C1BF-494E-B29C-65B732D3D21A}")
    <DisplayName("Common Files")> Public Shared ReadOnly ProgramFilesCommon As New Guid("{F7F1ED05-9F6D-47A2-AAAE-29D317C6F066}")
    <DisplayName("Common Files")> Public Shared ReadOnly ProgramFilesCommonX64 As New Guid("{6365D5A7-0F0D-45E5-87F6-0DA56B6A4F7D}")
    ''' <summary>
    ''' ProgramFilesCommon, ProgramFilesCommonX64 and ProgramFilesCommonX86 all read "Common Files".
    ''' Callers needing the bitness must compare the Guid, not the name.
    ''' </summary>
    <DisplayName("Common Files")> Public Shared ReadOnly ProgramFilesCommonX86 As New Guid("{DE974D24-D9C6-4D3E-BF91-F4455120B917}")
    <DisplayName("Program Files")> Public Shared ReadOnly ProgramFilesX64 As New Guid("{6D809377-6AF0-444B-8957-A3773F02200E}")
    <DisplayName("Program Files")> Public Shared ReadOnly ProgramFilesX86 As New Guid("{7C5A40EF-A0FB-4BFC-874A-C0F2E0B9FA8E}")
    <DisplayName("Programs")> Public Shared ReadOnly Programs As New Guid("{A77F5D77-2E2B-44C3-A6A2-ABA601054A51}")
    ''' <summary>
    ''' The brackets escape the keyword. The field's name, as seen by reflection and by callers, is
    ''' Public.
    ''' </summary>
    <DisplayName("Public")> Public Shared ReadOnly [Public] As New Guid("{DFDF76A2-C82A-4D63-906A-5644AC457385}")
    <DisplayName("Public Desktop")> Public Shared ReadOnly PublicDesktop As New Guid("{C4AA340D-F20F-4863-AFEF-F87EF2E6BA25}")
    <DisplayName("Public Documents")> Public Shared ReadOnly PublicDocuments As New Guid("{ED4824AF-DCE4-45A8-81E2-FC7965083634}")
    <DisplayName("Public Downloads")> Public Shared ReadOnly PublicDownloads As New Guid("{3D644C9B-1FB8-4F30-9B45-F670235F79C0}")
    ''' <summary>
    ''' This field repeats "GameExplorer" from GameTasks, so the two ids produce the same display
    ''' name.
    ''' </summary>
    <DisplayName("GameExplorer")> Public Shared ReadOnly PublicGameTasks As New Guid("{DEBF2536-E1A8-4C59-B6A2-414586476AEA}")
    <DisplayName("Libraries")> Public Shared ReadOnly PublicLibraries As New Guid("{48DAF80B-E6CF-4F4E-B800-0E69D84EE384}")
    <DisplayName("Public Music")> Public Shared ReadOnly PublicMusic As New Guid("{3214FAB5-9757-4298-BB61-92A9DEAA44FF}")
    <DisplayName("Public Pictures")> Public Shared ReadOnly PublicPictures As New Guid("{B6EBFB86-6907-413C-9AF7-4FC2ABF07CC5}")
    <DisplayName("Ringtones")> Public Shared ReadOnly PublicRingtones As New Guid("{E555AB60-153B-4D17-9F04-A5FE99FC15EC}")
    <DisplayName("Public Account Pictures")> Public Shared ReadOnly PublicUserTiles As New Guid("{0482AF6C-08F1-4C34-8C90-E17EC98B1E17}")
    <DisplayName("Public Videos")> Public Shared ReadOnly PublicVideos As New Guid("{2400183A-6185-49FB-A2D8-4A392A602BA3}")
    <DisplayName("Quick Launch")> Public Shared ReadOnly QuickLaunch As New Guid("{52A4F021-7B75-48A9-9F6B-4B87A210BC8F}")
    <DisplayName("Recent Items")> Public Shared ReadOnly Recent As New Guid("{AE50C081-EBD2-438A-8655-8A092E34987A}")
    <DisplayName("Recorded Calls")> Public Shared ReadOnly RecordedCalls As New Guid("{2F8B40C2-83ED-48EE-B383-A1F157EC6F9A}")
    <DisplayName("Recorded TV")> Public Shared ReadOnly RecordedTVLibrary As New Guid("{1A6FDBA2-F42D-4358-A798-B74D745926C5}")
    <DisplayName("Recycle Bin")> Public Shared ReadOnly RecycleBinFolder As New Guid("{B7534046-3ECB-4C18-BE4E-64CD4CB7D6AC}")
    <DisplayName("Resources")> Public Shared ReadOnly ResourceDir As New Guid("{8AD10C31-2ADB-4296-A8F7-E4701232C972}")
    <DisplayName("Retail Demo")> Public Shared ReadOnly RetailDemo As New Guid("{12D4C69E-24AD-4923-BE19-31321C43A767}")
    <DisplayName("Ringtones")> Public Shared ReadOnly Ringtones As New Guid("{C870044B-F49E-4126-A9C3-B52A1FF411E8}")
    <DisplayName("RoamedTileImages")> Public Shared ReadOnly RoamedTileImages As New Guid("{AAA8D5A5-F1D6-4259-BAA8-78E7EF60835E}")
    <DisplayName("Roaming")> Public Shared ReadOnly RoamingAppData As New Guid("{3EB685DB-65F9-4CF6-A03A-E3EF65729F3D}")
    <DisplayName("RoamingTiles")> Public Shared ReadOnly RoamingTiles As New Guid("{00BCFC5A-ED94-4E48-96A1-3F6217F21990}")
    <DisplayName("Sample Music")> Public Shared ReadOnly SampleMusic As New Guid("{B250C668-F57D-4EE1-A63C-290EE7D1AA1F}")
    <DisplayName("Sample Pictures")> Public Shared ReadOnly SamplePictures As New Guid("{C4900540-2379-4C75-844B-64E6FAF8716B}")
    <DisplayName("Sample Playlists")> Public Shared ReadOnly SamplePlaylists As New Guid("{15CA69B3-30EE-49C1-ACE1-6B5EC372AFB5}")
    <DisplayName("Sample Videos")> Public Shared ReadOnly SampleVideos As New Guid("{859EAD94-2E85-48AD-A71A-0969CB56A6CD}")
    <DisplayName("Saved Games")> Public Shared ReadOnly SavedGames As New Guid("{4C5C32FF-BB9D-43B0-B5B4-2D72E54EAAA4}")
    <DisplayName("Saved Pictures")> Public Shared ReadOnly SavedPictures As New Guid("{3B193882-D3AD-4EAB-965A-69829D1FB59F}")
    <DisplayName("Saved Pictures Library")> Public Shared ReadOnly SavedPicturesLibrary As New Guid("{E25B5812-BE88-4BD9-94B0-29233477B6C3}")
    <DisplayName("Searches")> Public Shared ReadOnly SavedSearches As New Guid("{7D1D3A04-DEBB-4115-95CF-2F29DA2920DA}")
    <DisplayName("Screenshots")> Public Shared ReadOnly Screenshots As New Guid("{B7BEDE81-DF94-4682-A7D8-57A52620B86F}")
    <DisplayName("Offline Files")> Public Shared ReadOnly SEARCH_CSC As New Guid("{EE32E446-31CA-4ABA-814F-A5EBD2FD6D5E}")
    <DisplayName("Microsoft Office Outlook")> Public Shared ReadOnly SEARCH_MAPI As New Guid("{98EC0E18-2098-4D44-8644-66979315A281}")
    ''' <summary>
    ''' SearchHistory shares "History" with History. The lookup result alone cannot say which of the
    ''' two ids was given.
    ''' </summary>
    <DisplayName("History")> Public Shared ReadOnly SearchHistory As New Guid("{0D4C3DB6-03A3-462F-A0E6-08924C41B5D4}")
    <DisplayName("Search Results")> Public Shared ReadOnly SearchHome As New Guid("{190337D1-B8CA-4121-A639-6D472D16972A}")
    <DisplayName("Templates")> Public Shared ReadOnly SearchTemplates As New Guid("{7E636BFE-DFA9-4D5E-B456-D7B39851D8A9}")
    <DisplayName("SendTo")> Public Shared ReadOnly SendTo As New Guid("{8983036C-27C0-404B-8F08-102D10DCFD74}")
    <DisplayName("Gadgets")> Public Shared ReadOnly SidebarDefaultParts As New Guid("{7B396E54-9EC5-4300-BE0A-2482EBAE1A26}")
    <DisplayName("Gadgets")> Public Shared ReadOnly SidebarParts As New Guid("{A75D362E-50FC-4FB7-AC2C-A8BEAA314493}")
    <DisplayName("OneDrive")> Public Shared ReadOnly SkyDrive As New Guid("{A52BBA46-E9E1-435F-B3D9-28DAA648C0F6}")
    <DisplayName("Camera Roll")> Public Shared ReadOnly SkyDriveCameraRoll As New Guid("{767E6811-49CB-4273-87C2-20F355E1085B}")
    <DisplayName("Documents")> Public Shared ReadOnly SkyDriveDocuments As New Guid("{24D89E24-2F19-4534-9DDE-6A6671FBB8FE}")
    <DisplayName("OneDriveMusic")> Public Shared ReadOnly SkyDriveMusic As New Guid("{C3F2459E-80D6-45DC-BFEF-1F769F2BE730}")
    <DisplayName("Pictures")> Public Shared ReadOnly SkyDrivePictures As New Guid("{339719B5-8C47-4894-94C2-D8F77ADD44A6}")
    <DisplayName("Start Menu")> Public Shared ReadOnly StartMenu As New Guid("{625B53C3-AB48-4EC1-BA1F-A1EF4146FC19}")
    <DisplayName("StartMenuAllPrograms")> Public Shared ReadOnly StartMenuAllPrograms As New Guid("{F26305EF-6948-40B9-B255-81453D09C785}")
    <DisplayName("Startup")> Public Shared ReadOnly Startup As New Guid("{B97D20BB-F46A-4C97-BA10-5E3608430854}")
    <DisplayName("Sync Center")> Public Shared ReadOnly SyncManagerFolder As New Guid("{43668BF8-C14E-49B2-97C9-747784D784B7}")
    <DisplayName("Sync Results")> Public Shared ReadOnly SyncResultsFolder As New Guid("{289A9A43-BE44-4057-A41B-587A76D7E7F9}")
    <DisplayName("Sync Setup")> Public Shared ReadOnly SyncSetupFolder As New Guid("{0F214138-B1D3-4A90-BBA9-27CBC0C5389A}")
    ''' <summary>
    ''' Inside this class an unqualified System binds to this field before the namespace. Any
    ''' namespace-qualified name written here needs Global.System, while unqualified type names such
    ''' as Guid are unaffected.
    ''' </summary>
    <DisplayName("System32")> Public Shared ReadOnly System As New Guid("{1AC14E77-02E7-4E5D-B744-2EB1AE5198B7}")
    <DisplayName("System32")> Public Shared ReadOnly SystemX86 As New Guid("{D65231B0-B2F1-4857-A4CE-A8E7C6EA7D27}")
    <DisplayName("Templates")> Public Shared ReadOnly Templates As New Guid("{A63293E8-664E-48DB-A079-DF759E0509F7}")
    <DisplayName("User Pinned")> Public Shared ReadOnly UserPinned As New Guid("{9E3995AB-1F9C-4F13-B827-48B24B6C7174}")
    <DisplayName("Users")> Public Shared ReadOnly UserProfiles As New Guid("{0762D272-C50A-4BB0-A382-697DCD729B80}")
    <DisplayName("Programs")> Public Shared ReadOnly UserProgramFiles As New Guid("{5CD7AEE2-2219-4A67-B85D-6C9CE15660CB}")
    <DisplayName("Programs")> Public Shared ReadOnly UserProgramFilesCommon As New Guid("{BCBD3057-CA5C-4622-B42D-BC56DB0AE516}")
    ''' <summary>
    ''' This text is returned literally. No user name is looked up or substituted.
    ''' </summary>
    <DisplayName("The user's full name")> Public Shared ReadOnly UsersFiles As New Guid("{F3CE0F7C-4901-4ACC-8648-D5D44B04EF8F}")
    <DisplayName("Libraries")> Public Shared ReadOnly UsersLibraries As New Guid("{A302545D-DEFF-464B-ABE8-61C8648D939B}")
    <DisplayName("Videos")> Public Shared ReadOnly Videos As New Guid("{18989B1D-99B5-455B-841C-AB7C74E4DDFC}")
    <DisplayName("Videos")> Public Shared ReadOnly VideosLibrary As New Guid("{491E922F-5643-4AF4-A7EB-4E7A138D8174}")
    ''' <summary>
    ''' A new field is picked up by the reflection loop with no other registration, but only if it
    ''' is declared Public Shared and typed Guid. A Private or instance field is silently left out
    ''' of the map.
    ''' </summary>
    <DisplayName("Windows")> Public Shared ReadOnly Windows As New Guid("{F38BF404-1D43-42F2-9305-67DE0B28FC23}")

    ''' <summary>
    ''' Returns the shared dictionary itself, so any change made through it affects every later
    ''' lookup.
    ''' </summary>
    Public Shared ReadOnly Property Folders As Dictionary(Of Guid, String)
      Get
        ' Because the live map is returned, removing a key makes GetDisplayName fall back to the
        ' template for that id, and adding a key makes it return the added text. Dictionary is not
        ' synchronized, so writes through this property need outside locking if other threads are
        ' calling GetDisplayName.
        Return KnownFolder._folders
      End Get
    End Property

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Unknown ids are not an error; they yield the Guid formatted into a fixed template.
    ''' </summary>
    Public Shared Function GetDisplayName(ByVal folderId As Guid) As String
      ' TryGetValue always overwrites this initial value. On a miss it sets the variable to
      ' Nothing, but the early return below keeps that Nothing from escaping.
      Dim displayName As String = String.Empty
      If Not KnownFolder._folders.TryGetValue(folderId, displayName) Then
        ' The id is the only format argument, index 0. A template placeholder without a format
        ' specifier renders it through Guid.ToString(), which gives lowercase hex with hyphens and
        ' no braces. A placeholder with index 1 or higher would make String.Format throw
        ' FormatException.
        Return String.Format(StringDecoder.qz(-1185108701), folderId)
      End If
      ' Known ids return the stored text unchanged: the Downloads Guid yields "Downloads", and
      ' both Videos and VideosLibrary yield "Videos". A Nothing value added through Folders comes
      ' back as Nothing, not as the template.
      Return displayName
    End Function

#End Region

  End Class
End Namespace
