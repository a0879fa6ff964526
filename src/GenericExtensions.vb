' Hosts a group of sub-extensions behind a single IPlugIn. It builds them into the m_Extensions
' dictionary and passes each host callback (document changes, selection, data changes, published
' information, shutdown) on to every entry. Extensions and UI entries (status-strip button,
' main-menu buttons, a settings menu with report and system-message items, search providers) are
' added by RegisterExtensions. That runs once when the PlugInManager property is first set and
' again on every extension-point change, and keys and flags keep each addition to one time. The
' constructor first prepares shared services: the data source, cloud credentials from a protected
' file, localization, the embedded browser engine and a trace instance. Menu handlers open forms,
' add plan images to the room-book report, and export room and inventory lists to a tab-separated
' file or an Excel workbook.
Imports System.Collections.Generic
Imports System.Linq
Imports System.Text
Imports System.IO

Imports ISH
Imports ISH.LogHandler
Imports ISH.DataBase
Imports ISH.XMLStructure
Imports ISH.ISHGeometrics
Imports ISH.ISHCollections
Imports ISH.XMLStructure.XMLDocument
Imports ISH.ISH2DEngine.ISHDocuments
Imports ISH.ISH2DEngine.ISHGraphObjects

Imports ISH.PlugInLib
Imports ISH.PlugInLib.Infrastructure
Imports ISH.BLL
Imports ISH.Crypto
Imports ISH.Localization
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Windows.Forms.Form

''' <summary>
''' The class acts as a composite: the host talks to this one IPlugIn, and every call it receives is
''' passed on to the entries of m_Extensions.
''' </summary>
<PlugInInfoAttribute("Allgemeine Erweiterungen", False, "Stellt verschiedene allgemeine Erweiterungen im Programm bereit.", True, "xxxxxxx")> _
Public Class GenericExtensions
#Region "declarations"


    Implements IPlugIn

    ''' <summary>
    ''' Set only through the PlugInManager property and Nothing until the host assigns it, which is
    ''' why InitializeExtensions does nothing when the constructor calls it.
    ''' </summary>
    Private m_PlugInManager As PlugInManager
    ''' <summary>
    ''' Default data source of the project active at construction; it is not reassigned in this
    ''' class, and every extension, dialog and query here uses this same instance.
    ''' </summary>
    Private m_datasource As ISHDataSource


    Public Event PlugInClosed As PlugInClosedHandler Implements IPlugIn.PlugInClosed
    Public Event PlugInError As PlugInErrorHandler Implements IPlugIn.PlugInError

#End Region


    ''' <summary>
    ''' Forwards to every registered extension in dictionary order. The single Try around the loop
    ''' means an exception in one extension ends the loop, so later extensions miss that
    ''' notification, and the error is discarded. The other forwarding members follow the same
    ''' pattern.
    ''' </summary>
    Public Sub GraphDocChanged(ByVal GraphDoc As ISHGDocument) Implements IPlugIn.GraphDocChanged
        Try
            For Each ext As IPlugIn In m_Extensions.Values()
                ext.GraphDocChanged(GraphDoc)
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' This class owns no container form itself (see ContainerForm), so only the extensions react
    ''' to this call.
    ''' </summary>
    Public Sub InitializeContainerForm() Implements IPlugIn.InitializeContainerForm
        Try
            For Each ext As IPlugIn In m_Extensions.Values()
                ext.InitializeContainerForm()
            Next

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Hands the graph and XML documents to each extension; the extensions' Boolean results are not
    ''' combined or checked.
    ''' </summary>
    Public Function InitializePlugIn(ByVal GraphDoc As ISHGDocument, ByVal CurrXMLDoc As XMLDocument.XMLDoc) As Boolean Implements IPlugIn.InitializePlugIn
        Try
            For Each ext As IPlugIn In m_Extensions.Values()
                ext.InitializePlugIn(GraphDoc, CurrXMLDoc)
            Next
        Catch ex As Exception
        End Try


    End Function

    ''' <summary>
    ''' Asks each extension to shut down in dictionary order; their return values are ignored.
    ''' </summary>
    Public Function ShutDownPlugIn() As Boolean Implements IPlugIn.ShutDownPlugIn
        Try
            For Each ext As IPlugIn In m_Extensions.Values()
                ext.ShutDownPlugIn()
            Next
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Set once InitializeExtensions has run with a manager present; it keeps the extension-point
    ''' handler from being hooked and the extensions from being built a second time.
    ''' </summary>
    Dim m_Initialized As Boolean = False
    ''' <summary>
    ''' Registry of sub-extensions under fixed keys. The Register* methods check these keys, so
    ''' repeated extension-point events add each entry only once. Some keys hold placeholder
    ''' AbstractPlugInUC instances that only record that a menu entry was added.
    ''' </summary>
    Dim m_Extensions As New Dictionary(Of String, IPlugIn)

    ''' <summary>
    ''' Returns Nothing and ignores assignments, so the host gets no form, menu or docking content
    ''' from this plug-in itself.
    ''' </summary>
    Public Property ContainerForm As Form Implements IPlugIn.ContainerForm
        Get
            Return Nothing
        End Get
        Set(ByVal value As Form)
        End Set
    End Property

    Public Property ContainerFormMenu As MenuStrip Implements IPlugIn.ContainerFormMenu
        Get
            Return Nothing
        End Get
        Set(ByVal value As MenuStrip)
        End Set
    End Property

    Public Property DockingForm As WeifenLuo.WinFormsUI.Docking.IDockContent Implements IPlugIn.DockingForm
        Get
            Return Nothing
        End Get
        Set(ByVal value As WeifenLuo.WinFormsUI.Docking.IDockContent)
        End Set
    End Property

    Public Property PlugInManager As PlugInManager Implements IPlugIn.PlugInManager
        Get
            Return m_PlugInManager
        End Get
        Set(ByVal value As PlugInManager)
            ' Order matters here. The manager is stored first so InitializeExtensions sees it,
            ' then the extensions are built, and only afterwards does the loop hand the same
            ' manager to every extension, including the ones just created.
            m_PlugInManager = value

            InitializeExtensions()

            Try
                For Each ext As IPlugIn In m_Extensions.Values()
                    ext.PlugInManager = value
                Next
            Catch ex As Exception
            End Try

        End Set
    End Property

    Public Sub CollectedDataChanged(ByVal sender As Object) Implements IPlugIn.CollectedDataChanged
        Try

            For Each ext As IPlugIn In m_Extensions.Values()
                ext.CollectedDataChanged(sender)
            Next
        Catch ex As Exception
        End Try
    End Sub

    Public Sub XMLDocChanged(ByVal CurrXMLDoc As XMLDocument.XMLDoc) Implements IPlugIn.XMLDocChanged
        Try
            For Each ext As IPlugIn In m_Extensions.Values()
                ext.XMLDocChanged(CurrXMLDoc)
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Broadcasts to every extension whatever the Receiver is; any filtering by receiver is left to
    ''' each extension.
    ''' </summary>
    Public Sub PublishInformation(ByVal Receiver As String, ByVal Sender As String, ByVal Key As String, ByVal Data As Object) Implements IPlugIn.PublishInformation
        Try
            For Each ext As IPlugIn In m_Extensions.Values()
                ext.PublishInformation(Receiver, Sender, Key, Data)
            Next

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Answers no query itself and does not ask the extensions, so callers get Nothing.
    ''' </summary>
    Public Function QueryInformation(ByVal Key As String, ByVal Queried As String, ByVal sender As String) As Object Implements IPlugIn.QueryInformation
        Return Nothing
    End Function

    Public Sub UpgradeTypeDescriptorBeforSelect(ByVal SelectedObject As ISHTypeDescriptor) Implements IPlugIn.UpgradeTypeDescriptorBeforSelect
        Try
            For Each ext As IPlugIn In m_Extensions.Values()
                ext.UpgradeTypeDescriptorBeforSelect(SelectedObject)
            Next
        Catch ex As Exception
        End Try

    End Sub

#Region "security"

#End Region

    ''' <summary>
    ''' Quoted, comma-separated RKV ids of the latest selection, in the form used inside an SQL IN
    ''' list; rebuilt on each selection change.
    ''' </summary>
    Private m_rkvids As String = ""
    Public Sub SelectedGraphElementsChanged(ByVal Elements As ISHHashArrayList) Implements IPlugIn.SelectedGraphElementsChanged
        Try
            Dim RKVIDSStrB As String = ""
            For Each ext As IPlugIn In m_Extensions.Values()
                ext.SelectedGraphElementsChanged(Elements)
            Next
            ' Only elements with a non-empty RKVId and a GewerkID of 0, 49 or 188 are collected;
            ' all elements were still passed to the extensions above.
            For Each GrElement As ISHGBase In Elements
                If GrElement.RKVId <> String.Empty Then
                    If GrElement.GewerkID = 0 Or GrElement.GewerkID = 49 Or GrElement.GewerkID = 188 Then
                        RKVIDSStrB &= "'" & GrElement.RKVId & "',"
                    End If

                End If
            Next
            ' Removes the trailing comma: ids A and B build 'A','B', which becomes 'A','B'. With
            ' no matching element the result is the empty string.
            RKVIDSStrB = RKVIDSStrB.TrimEnd(",")
            ' Written only after the whole loop succeeds; if any step throws, m_rkvids keeps its
            ' previous value.
            m_rkvids = RKVIDSStrB
        Catch ex As Exception
        End Try
    End Sub

#Region "Construction/Destruction"

    ''' <summary>
    ''' Runs before the host assigns PlugInManager, so the InitializeExtensions call here finds no
    ''' manager and returns at once; the actual registration happens in the PlugInManager setter.
    ''' </summary>
    Public Sub New()

        m_datasource = XMLProject.ActiveProject.DefaultDataSource
        ' Registers any saved cloud credentials before the rest of the plug-in starts; this call
        ' sits outside any Try, so its exceptions leave the constructor.
        InitializeCloudService()
        InitializeLocalization()
        InitializeExtensions()
        InitializeCefSharp()

        ' Each constructed instance assigns a new TraceInstance to the shared manager.
        PlugInManager.Instance.DBTrace = New TraceInstance


        ' The status-strip labels can only be filled once that extension point exists, so this
        ' handler waits for its change event instead of filling them now.
        AddHandler PlugInManager.Instance.ExtensionPointChangedEvent, Sub(sender, e)
                                                                          If e.Name = ExtensionPoints.RKVView_StatusStrip Then
                                                                              AddUserInfoToMainToolbar()
                                                                              AddCustomerInfoToMainToolbar()
                                                                          End If

                                                                      End Sub
    End Sub
    ''' <summary>
    ''' Settings menu shared by the system-message, report-designer, report and VELDALIX entries;
    ''' RegisterSettingsMenuItem creates it at most once, on whichever of those steps runs first.
    ''' </summary>
    Dim m_SettingsMenuItem As ToolStripMenuItem = Nothing

    ''' <summary>
    ''' Fixed key material used only to read cloud files stored in the older AES format;
    ''' SaveCloudService never uses it.
    ''' </summary>
    Protected Const CryptoPwd As String = "abcdef"
    Protected Const CryptoSalt As String = "zyxwvu"
    ''' <summary>
    ''' Reads URL;UserName;Password from Cloud\Cloud.config under the app-data path and registers
    ''' them with CloudServices. Three readings are tried in order: current-user data protection,
    ''' then the password-based AES format, then the raw text. If the file is missing, nothing is
    ''' registered.
    ''' </summary>
    Private Sub InitializeCloudService()
        Dim f As String = Path.Combine(PlugInManager.AppDataPath, "Cloud\Cloud.config")

        If File.Exists(f) Then
            Dim s As String = File.ReadAllText(f)
            Dim decryptedpwd As String
            Try
                ' SaveCloudService protects the file with the current user's data protection.
                decryptedpwd = System.Text.Encoding.UTF8.GetString(System.Security.Cryptography.ProtectedData.Unprotect(Convert.FromBase64String(s), Nothing, System.Security.Cryptography.DataProtectionScope.CurrentUser))
            Catch ex As Exception
                ' A file saved before that is encrypted with the fixed password and salt.
                decryptedpwd = AESCrypto.DecryptByPassword(s, CryptoPwd, CryptoSalt)
            End Try
            ' If the AES path yields an empty string, the file content is used unchanged as the
            ' credential line.
            If decryptedpwd = String.Empty Then
                decryptedpwd = s
            End If
            ' Fields are taken in the order SaveCloudService writes them. With fewer than three
            ' fields, sarr(1) or sarr(2) is out of range, and that exception is not caught here.
            Dim sarr() As String = decryptedpwd.Split(";")
            CloudServices.CloudServices.Register(sarr(0), sarr(1), sarr(2))
        End If

    End Sub

    ''' <summary>
    ''' The language comes from the RKVView.Core.Language setting, falling back to de-AT, and is
    ''' applied to the shared resource manager together with this instance's data source.
    ''' </summary>
    Private Sub InitializeLocalization()
        Dim lang As String = PropertyService.Get(Of String)("RKVView.Core.Language", "de-AT")
        ISH.BLL.Localization.ISHResourceManager.Initialize(m_datasource, lang, Nothing)
    End Sub

    'Provided SecurityPolicy
    Public Const ProvidedName_SysMsg As String = "SystemMeldungen"
    ''' <summary>
    ''' Each ProvidedName_* is the security-policy name looked up. For these last three it is also
    ''' the m_Extensions key that records that the menu entry was added; system messages use the key
    ''' SysMsg instead.
    ''' </summary>
    Public Const ProvidedName_ReportDesigner As String = "ReportDesigner"
    Public Const ProvidedName_RoomListReport As String = "RaumbuchBericht"
    Public Const ProvidedName_VELDALIXInventarVergleich As String = "VELDALIX_Raumliste_Inventarvergleich"

    ''' <summary>
    ''' Single reminder window, reused while it is alive and recreated by ShowSysMsgReminderForm
    ''' once disposed.
    ''' </summary>
    Private m_SysMsgReminderForm As FSysMsgReminder

    ''' <summary>
    ''' Assigned only when the new property grid setting is on; otherwise it stays Nothing.
    ''' </summary>
    Private m_PropertyGrid As PropertyGrid
    Private m_ServerFilesRegistered As Boolean = False


    ''' <summary>
    ''' One-shot flags for UI items that are not tracked in m_Extensions; they stop the status-strip
    ''' button and the menu buttons from being added again on later extension-point events.
    ''' </summary>
    Private m_CloudServiceRegisterd As Boolean = False
    Private m_IFCeRegisterd As Boolean = False
    Private m_UebernahmeAenderungenRegisterd As Boolean = False

    ''' <summary>
    ''' Does nothing when no cloud user is set. It creates the Cloud folder first because
    ''' File.WriteAllText does not create missing directories.
    ''' </summary>
    Private Sub SaveCloudService()
        Dim f As String = Path.Combine(PlugInManager.AppDataPath, "Cloud\Cloud.config")
        If CloudServices.CloudServices.CurrentUser IsNot Nothing Then
            Dim cloudData As String = CloudServices.CloudServices.CurrentUser.URL & ";" & CloudServices.CloudServices.CurrentUser.UserName & ";" & CloudServices.CloudServices.CurrentUser.Password
            If Not Directory.Exists(Path.GetDirectoryName(f)) Then
                Directory.CreateDirectory(Path.GetDirectoryName(f))
            End If
            ' This is the format InitializeCloudService reads back: URL;UserName;Password,
            ' protected for the current user.
            File.WriteAllText(f, Convert.ToBase64String(System.Security.Cryptography.ProtectedData.Protect(System.Text.Encoding.UTF8.GetBytes(cloudData), Nothing, System.Security.Cryptography.DataProtectionScope.CurrentUser)))
        End If
    End Sub

    ''' <summary>
    ''' Runs its body at most once, and only after a manager is present. The flag is set only after
    ''' every step has finished.
    ''' </summary>
    Private Sub InitializeExtensions()

        If Me.PlugInManager IsNot Nothing And Not m_Initialized Then
            AddHandler m_PlugInManager.ExtensionPointChangedEvent, AddressOf OnExtensionPointChanged
            ' Runs the registrations once right away with an empty extension-point name. Steps
            ' that react only to RKVView.MainMenu do nothing on this pass and wait for that event.
            RegisterExtensions(New ExtensionPointChangedEventArgs(String.Empty, Nothing))

            ' Both run after RegisterExtensions, so RegisterNewPropertyGrid's first call still
            ' sees m_PropertyGrid as Nothing.
            RegisterSearchProvider()
            ReplaceDefaultPropertyGrid()


            m_Initialized = True
        End If

    End Sub

    ''' <summary>
    ''' Adds up to three search providers, each a shared singleton created at most once. The
    ''' inventory provider is added when the user may read SAPInventar or Applixdaten. The other two
    ''' are added only when their setting is true, and both settings default to False.
    ''' </summary>
    Private Sub RegisterSearchProvider()
        If Me.PlugInManager IsNot Nothing Then
            If InventorySearchProvider.Instance Is Nothing Then
                Dim invSecPolicy As Secure.Interface.ISecurityPolicy = PlugInManager.Instance.SecurityProvider.GetInheritedSecPolicy("SAPInventar")
                Dim ApplixSecPolicy As Secure.Interface.ISecurityPolicy = PlugInManager.Instance.SecurityProvider.GetInheritedSecPolicy("Applixdaten")
                ' OrElse: read permission on either policy is enough.
                If invSecPolicy.AllowRead OrElse ApplixSecPolicy.AllowRead Then
                    InventorySearchProvider.Instance = New InventorySearchProvider(m_datasource)
                    PlugInManager.SearchProviders.Add(InventorySearchProvider.Instance.Id, InventorySearchProvider.Instance)
                End If

            End If
            If PropertyService.Get(Of Boolean)("RKVView.Remedy.Datensuche", False) Then

                If RemedySearchProvider.Instance Is Nothing Then
                    RemedySearchProvider.Instance = New RemedySearchProvider(m_datasource)
                    PlugInManager.SearchProviders.Add(RemedySearchProvider.Instance.Id, RemedySearchProvider.Instance)
                End If
            End If

            If PropertyService.Get(Of Boolean)("RKVView.LAG.Raumsuche", False) Then

                If LAGRaumdatenSearchProvider.Instance Is Nothing Then
                    LAGRaumdatenSearchProvider.Instance = New LAGRaumdatenSearchProvider(m_datasource)
                    PlugInManager.SearchProviders.Add(LAGRaumdatenSearchProvider.Instance.Id, LAGRaumdatenSearchProvider.Instance)
                End If

            End If

        End If
    End Sub

    ''' <summary>
    ''' Points the browser engine at the subprocess, locales and resources under LibCefPath.
    ''' CefSharp can be initialized only once per process, hence the IsInitialized check for later
    ''' instances.
    ''' </summary>
    Private Sub InitializeCefSharp()
        If Not CefSharp.Cef.IsInitialized Then
            Dim s As New CefSharp.WinForms.CefSettings
            s.BrowserSubprocessPath = System.IO.Path.Combine(PlugInManager.LibCefPath, "CefSharp.BrowserSubprocess.exe")
            s.LocalesDirPath = System.IO.Path.Combine(PlugInManager.LibCefPath, "locales")
            s.ResourcesDirPath = PlugInManager.LibCefPath
            ' Turns off the on-disk GPU shader cache.
            s.CefCommandLineArgs.Add("disable-gpu-shader-disk-cache", "1")
            CefSharp.Cef.Initialize(s)
        End If

    End Sub

    Private Sub OnExtensionPointChanged(sender As Object, e As ExtensionPointChangedEventArgs)
        RegisterExtensions(e)
    End Sub
    ''' <summary>
    ''' Called once at start and on every extension-point change; each step checks its own key or
    ''' flag, so repeated calls are expected. The order of the four steps that take e decides the
    ''' order of their entries and separators in the settings menu.
    ''' </summary>
    Private Sub RegisterExtensions(ByVal e As ExtensionPointChangedEventArgs)
        RegisterServerFiles()
        RegisterApplixData()
        RegisterSAPInventory()
        RegisterPitFM()
        RegisterWaveOE()
        RegisterRoomRkvIdExport()
        RegisterREMEDYInventory()
        RegisterSysMessages(e)
        RegisterNewPropertyGrid(e)
        RegisterCloudService()
        RegisterIFC()
        RegisterUebernahmeAenderungen()
        RegisterReportDesigner(e)
        RegisterReport(e)
        RegisterVELDALIXRoomlist(e)
    End Sub

    ''' <summary>
    ''' Once the file-link container exists, the container's existing controls are removed first, so
    ''' the new ucServerFiles control is its only child and fills it.
    ''' </summary>
    Private Sub RegisterServerFiles()
        Dim ServerFilesControl As Control = Nothing
        If m_Extensions.ContainsKey("ServerFiles") = False AndAlso PlugInManager.ExtensionPoints.ContainsKey(ExtensionPoints.RKVView_FileLinkContainer_Main) Then

            Dim FileLinkContainer As Control = CType(PlugInManager.ExtensionPoints(ExtensionPoints.RKVView_FileLinkContainer_Main), Control)
            ServerFilesControl = New ucServerFiles(m_datasource, PlugInManager)
            ServerFilesControl.Dock = DockStyle.Fill
            FileLinkContainer.Controls.Clear()
            FileLinkContainer.Controls.Add(ServerFilesControl)

            m_Extensions.Add("ServerFiles", ServerFilesControl)
        End If
    End Sub
    ''' <summary>
    ''' Adds a cloud login button once the status strip exists. Clicking it pre-fills the dialog
    ''' with the current user; on confirmation it replaces the user and saves it through
    ''' SaveCloudService. Any failure is shown in a message box.
    ''' </summary>
    Private Sub RegisterCloudService()
        Dim CloudLoginToolStripButton As ToolStripButton = Nothing

        If m_CloudServiceRegisterd = False AndAlso PlugInManager.ExtensionPoints.ContainsKey(ExtensionPoints.RKVView_StatusStrip) Then
            Dim statusBar As StatusStrip = CType(PlugInManager.ExtensionPoints(ExtensionPoints.RKVView_StatusStrip), StatusStrip)
            CloudLoginToolStripButton = New ToolStripButton("", My.Resources.CloudUser)
            CloudLoginToolStripButton.TextImageRelation = TextImageRelation.ImageBeforeText
            AddHandler CloudLoginToolStripButton.Click, Sub(sender, e)
                                                            Try
                                                                Dim dlg As New CloudServices.FLoginDialog()
                                                                If CloudServices.CloudServices.CurrentUser IsNot Nothing Then
                                                                    dlg.CloudUrl = CloudServices.CloudServices.CurrentUser.URL
                                                                    dlg.Username = CloudServices.CloudServices.CurrentUser.UserName
                                                                    dlg.Passwort = CloudServices.CloudServices.CurrentUser.Password
                                                                End If
                                                                Dim b As Nullable(Of Boolean) = dlg.ShowDialog()
                                                                ' ShowDialog returns a nullable Boolean; only an
                                                                ' explicit True counts as confirmation, and Nothing
                                                                ' or False leave the user unchanged.
                                                                If b IsNot Nothing AndAlso b Then
                                                                    CloudServices.CloudServices.CurrentUser = New CloudServices.CloudUser(dlg.CloudUrl, dlg.Username, dlg.Passwort)
                                                                    SaveCloudService()
                                                                End If
                                                            Catch ex As Exception
                                                                MsgBox("Es ist ein Fehler bei der Anmeldung aufgetreten!" & vbNewLine & ex.Message, vbExclamation, "Cloud Login...")
                                                            End Try

                                                        End Sub

            Try
                ' Places the button before the last two items: with 5 items it goes to index 3.
                ' With fewer than two items the index is negative, Insert throws, and the button
                ' is appended instead.
                statusBar.Items.Insert(statusBar.Items.Count - 2, CloudLoginToolStripButton)
            Catch ex As Exception
                statusBar.Items.Add(CloudLoginToolStripButton)
            End Try

            statusBar.Refresh()


            m_CloudServiceRegisterd = True
        End If
    End Sub
    ''' <summary>
    ''' The IFC extension is always registered. The export button is added only when
    ''' RKVView.Core.ShowIFCExport is true and the main menu exists.
    ''' </summary>
    Private Sub RegisterIFC()

        If Not m_Extensions.ContainsKey("IFC") Then
            m_Extensions.Add("IFC", New IFC(m_datasource))
        End If

        If PropertyService.Get(Of Boolean)("RKVView.Core.ShowIFCExport", False) = True AndAlso m_IFCeRegisterd = False AndAlso PlugInManager.ExtensionPoints.ContainsKey(ExtensionPoints.RKVView_MainMenu) Then
            Dim mainMenu As MenuStrip = CType(PlugInManager.ExtensionPoints(ExtensionPoints.RKVView_MainMenu), MenuStrip)
            Dim mnuIfcExport As New ToolStripButton("IFC-Export")
            AddHandler mnuIfcExport.Click, Sub(sender, e)

                                               Try

                                                   ' Writes next to the current XML file: for
                                                   ' plans\site.rkvv the target is plans\site_ plus a
                                                   ' yyyyMMddHHmmss stamp plus .ifc. The Replace then
                                                   ' removes any remaining .rkvv text from the full
                                                   ' path.
                                                   IFC.WriteIfc((Path.Combine(Path.GetDirectoryName(XMLDoc.CurrentXMLDoc.XMLPath), Path.GetFileNameWithoutExtension(XMLDoc.CurrentXMLDoc.XMLPath)) + "_" + Now.ToString("yyyyMMddHHmmss") + ".ifc").Replace(".rkvv", ""))
                                               Catch ex As Exception
                                                   ShowError(GetType(GenericExtensions), "Fehler beim Schreiben der IFC Daten!", ex)
                                               End Try
                                           End Sub

            mainMenu.Items.Add(mnuIfcExport)
            mainMenu.Refresh()

            m_IFCeRegisterd = True
        End If


    End Sub
    ''' <summary>
    ''' Both the DwgChanges extension and its menu button depend on RKVView.Core.ShowDWGChanges;
    ''' when it is false nothing is registered. Each click opens a modal WPF window with a fresh
    ''' view and view model.
    ''' </summary>
    Private Sub RegisterUebernahmeAenderungen()

        If PropertyService.Get(Of Boolean)("RKVView.Core.ShowDWGChanges", False) = True Then
            If Not m_Extensions.ContainsKey("DwgChangesViewModel") Then
                m_Extensions.Add("DwgChangesViewModel", New DwgChanges())
            End If
            If m_UebernahmeAenderungenRegisterd = False AndAlso PlugInManager.ExtensionPoints.ContainsKey(ExtensionPoints.RKVView_MainMenu) Then
                Dim mainMenu As MenuStrip = CType(PlugInManager.ExtensionPoints(ExtensionPoints.RKVView_MainMenu), MenuStrip)
                Dim mnuDWGChanges As New ToolStripButton("Übernahme-Änderungen")
                AddHandler mnuDWGChanges.Click, Sub(sender, e)
                                                   Try
                                                       Dim vw As New ucDwgChanges
                                                       Dim vm As New DwgChangesViewModel(m_datasource)
                                                       vw.DataContext = vm
                                                       Dim wnd As New System.Windows.Window With {.Title = "Übernahme Änderungen", .Content = vw}
                                                       wnd.ShowDialog()
                                                   Catch ex As Exception
                                                       ShowError(GetType(GenericExtensions), "Fehler!", ex)
                                                   End Try
                                               End Sub

                mainMenu.Items.Add(mnuDWGChanges)
                mainMenu.Refresh()

                m_UebernahmeAenderungenRegisterd = True
            End If
        End If


    End Sub
    ''' <summary>
    ''' ApplixAssets, SAPInventory, PitFM, WaveOE and REMEDYInventory are added without conditions
    ''' on the first pass; their keys stop later passes from creating duplicates.
    ''' </summary>
    Private Sub RegisterApplixData()
        If Not m_Extensions.ContainsKey("ApplixAssets") Then
            Dim applixAssetsExt As New ApplixAssets(m_datasource)

            m_Extensions.Add("ApplixAssets", applixAssetsExt)
        End If
    End Sub
    Private Sub RegisterSAPInventory()
        If Not m_Extensions.ContainsKey("SAPInventory") Then
            Dim SAPInventory As New SAPInventory(m_datasource)
            m_Extensions.Add("SAPInventory", SAPInventory)
        End If
    End Sub
    Private Sub RegisterPitFM()
        If Not m_Extensions.ContainsKey("PitFM") Then
            Dim oe As New PitFM_OE(m_datasource)
            m_Extensions.Add("PitFM", oe)
        End If
    End Sub
    Private Sub RegisterWaveOE()
        If Not m_Extensions.ContainsKey("WaveOE") Then
            Dim oe As New IXMETEC.Wave_OE(m_datasource)
            m_Extensions.Add("WaveOE", oe)
        End If
    End Sub
    ''' <summary>
    ''' Unlike the others, this checks the setting again on every pass until it is true, because no
    ''' key is added while it is false.
    ''' </summary>
    Private Sub RegisterRoomRkvIdExport()
        If Not m_Extensions.ContainsKey("RoomRkvIdExport") Then
            If PropertyService.Get(Of Boolean)("RKVView.IXTENOR.RoomRkvIdExportEnabled", False) Then
                Dim roomExport As New RoomRkvIdExport()
                m_Extensions.Add("RoomRkvIdExport", roomExport)
            End If

        End If
    End Sub
    Private Sub RegisterREMEDYInventory()
        If Not m_Extensions.ContainsKey("REMEDYInventory") Then
            Dim remedyInv As New RemedyInventory(m_datasource)
            'REMEDYInventory
            m_Extensions.Add("REMEDYInventory", remedyInv)
        End If
    End Sub
    ''' <summary>
    ''' Acts only on the main-menu event. With read or write rights, the user gets the
    ''' system-message menu entries and the reminder when SelectUserSysMsg returns rows. Without
    ''' either right, only the reminder check runs, using SelectUserSysMsgFromISH. The SysMsg key is
    ''' added only in the first case, so the no-rights branch runs again on every later main-menu
    ''' event.
    ''' </summary>
    Private Sub RegisterSysMessages(ByVal e As ExtensionPointChangedEventArgs)
        Try
            If e.Name = "RKVView.MainMenu" Then
                'Security
                Dim secPolicy As Secure.Interface.SecurityPolicy = PlugInManager.Instance.SecurityProvider.GetInheritedSecPolicy(ProvidedName_SysMsg)
                If Not m_Extensions.ContainsKey("SysMsg") Then
                    If secPolicy.AllowWrite OrElse secPolicy.AllowRead Then
                        ' Placeholder that marks the entries as added; as an m_Extensions entry it
                        ' also receives every forwarded host call.
                        m_Extensions.Add("SysMsg", New AbstractPlugInUC)

                        Dim dt As DataTable = DBLayerSYSMSG.SelectUserSysMsg(m_datasource, m_PlugInManager.SecurityProvider.CurrentUser.ID)

                        If dt IsNot Nothing Then
                            If dt.Rows.Count > 0 Then
                                ShowSysMsgReminderForm()
                            End If
                        End If

                        Dim mainMenu = CType(e.ExtensionPoint, Windows.Forms.MenuStrip)
                        If m_SettingsMenuItem Is Nothing Then
                            RegisterSettingsMenuItem(mainMenu)
                        End If

                        ' Adds a separator only when earlier entries exist, so the first group in
                        ' the menu has none above it.
                        If m_SettingsMenuItem.HasDropDownItems Then
                            m_SettingsMenuItem.DropDownItems.Add(New ToolStripSeparator)
                        End If

                        ' Write permission adds the edit entry; read or write permission both get
                        ' the view entry.
                        If secPolicy.AllowWrite Then
                            m_SettingsMenuItem.DropDownItems.Add(CStr(ResourceManager.Instance.GetResource(LocalizationGenericExtension.ToolStripDropDownItem__mnuSysMeldungverw)), Nothing, AddressOf OnEditSystemMessages)
                        End If
                        m_SettingsMenuItem.DropDownItems.Add(CStr(ResourceManager.Instance.GetResource(LocalizationGenericExtension.ToolStripDropDownItem__mnuSysMeldunganz)), Nothing, AddressOf OnViewSystemMessages)

                    Else
                        Dim dt As DataTable = DBLayerSYSMSG.SelectUserSysMsgFromISH(m_datasource, m_PlugInManager.SecurityProvider.CurrentUser.ID)
                        If dt IsNot Nothing Then
                            If dt.Rows.Count > 0 Then
                                ShowSysMsgReminderForm()
                            End If
                        End If

                    End If
                    'Raumbuch-Report
                    secPolicy = PlugInManager.Instance.SecurityProvider.GetInheritedSecPolicy(ProvidedName_RoomListReport)
                    If Not m_Extensions.ContainsKey("Report") Then

                    End If
                End If
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Inserts right after the item keyed AnsichtToolStripMenuItem. If that key is absent,
    ''' IndexOfKey returns -1 and the menu goes to position 0.
    ''' </summary>
    Private Sub RegisterSettingsMenuItem(ByVal mainMenu As MenuStrip)
        If m_SettingsMenuItem Is Nothing Then
            m_SettingsMenuItem = New ToolStripMenuItem(ResourceManager.Instance.GetResource(LocalizationGenericExtension.ToolStripMenuItem__mnuSettings).ToString)
            mainMenu.Items.Insert(mainMenu.Items.IndexOfKey("AnsichtToolStripMenuItem") + 1, m_SettingsMenuItem)
        End If
    End Sub

    ''' <summary>
    ''' Runs on every extension-point change, so the grid is applied again each time; the setting
    ''' defaults to True.
    ''' </summary>
    Private Sub RegisterNewPropertyGrid(ByVal e As ExtensionPointChangedEventArgs)
        PropertyGrid.RegisterNewPropertyGrid(e)
        If PropertyService.Get(Of Boolean)("RKVView.Core.UseNewPropertyGrid", True) Then
            PropertyGrid.ApplyNewPropertyGrid(m_PropertyGrid)
        End If
    End Sub

    ''' <summary>
    ''' Creates the replacement grid and hands it to the shared manager when
    ''' RKVView.Core.UseNewPropertyGrid is on (default True).
    ''' </summary>
    Private Sub ReplaceDefaultPropertyGrid()
        If PropertyService.Get(Of Boolean)("RKVView.Core.UseNewPropertyGrid", True) Then
            m_PropertyGrid = New PropertyGrid
            PlugInManager.Instance.PropertyGrid = m_PropertyGrid
        End If
    End Sub


    ''' <summary>
    ''' Adds the report designer entry once, and only for users with write permission on the
    ''' ReportDesigner policy.
    ''' </summary>
    Private Sub RegisterReportDesigner(ByVal e As ExtensionPointChangedEventArgs)
        Try
            If e.Name = "RKVView.MainMenu" Then
                'Security
                Dim secPolicy As Secure.Interface.SecurityPolicy = PlugInManager.Instance.SecurityProvider.GetInheritedSecPolicy(ProvidedName_ReportDesigner)
                If Not m_Extensions.ContainsKey(ProvidedName_ReportDesigner) AndAlso secPolicy.AllowWrite Then
                    m_Extensions.Add(ProvidedName_ReportDesigner, New AbstractPlugInUC)

                    Dim mainMenu = CType(e.ExtensionPoint, MenuStrip)
                    If m_SettingsMenuItem Is Nothing Then
                        RegisterSettingsMenuItem(mainMenu)
                    End If

                    If m_SettingsMenuItem.HasDropDownItems Then
                        m_SettingsMenuItem.DropDownItems.Add(New ToolStripSeparator)
                    End If

                    m_SettingsMenuItem.DropDownItems.Add(CStr(ResourceManager.Instance.GetResource(LocalizationGenericExtension.ToolStripDropDownItem__mnuReportdesigner)), My.Resources.Report, AddressOf OnOpenReportDesigner)

                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Adds the room-book report entry once, for users with read permission on its policy.
    ''' </summary>
    Private Sub RegisterReport(ByVal e As ExtensionPointChangedEventArgs)
        Try
            If e.Name = "RKVView.MainMenu" Then
                'Security
                Dim secPolicy As Secure.Interface.SecurityPolicy = PlugInManager.Instance.SecurityProvider.GetInheritedSecPolicy(ProvidedName_RoomListReport)
                If Not m_Extensions.ContainsKey(ProvidedName_RoomListReport) AndAlso secPolicy.AllowRead Then
                    m_Extensions.Add(ProvidedName_RoomListReport, New AbstractPlugInUC)

                    Dim mainMenu = CType(e.ExtensionPoint, MenuStrip)
                    If m_SettingsMenuItem Is Nothing Then
                        RegisterSettingsMenuItem(mainMenu)
                    End If

                    If m_SettingsMenuItem.HasDropDownItems Then
                        m_SettingsMenuItem.DropDownItems.Add(New ToolStripSeparator)
                    End If

                    m_SettingsMenuItem.DropDownItems.Add(CStr(ResourceManager.Instance.GetResource(LocalizationGenericExtension.ToolStripDropDownItem__mnuRaumbuchBericht)), My.Resources.Report, AddressOf OnOpenReport)
                End If


            End If
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Adds two entries under one key: the room list export and the inventory comparison workbook.
    ''' </summary>
    Private Sub RegisterVELDALIXRoomlist(ByVal e As ExtensionPointChangedEventArgs)
        Try
            If e.Name = "RKVView.MainMenu" Then
                'Security
                Dim secPolicy As Secure.Interface.SecurityPolicy = PlugInManager.Instance.SecurityProvider.GetInheritedSecPolicy(ProvidedName_VELDALIXInventarVergleich)
                ' The VELDALIX key needs both read and write permission.
                If Not m_Extensions.ContainsKey(ProvidedName_VELDALIXInventarVergleich) AndAlso secPolicy.AllowRead AndAlso secPolicy.AllowWrite Then
                    m_Extensions.Add(ProvidedName_VELDALIXInventarVergleich, New AbstractPlugInUC)
                    Dim mainMenu = CType(e.ExtensionPoint, MenuStrip)
                    If m_SettingsMenuItem Is Nothing Then
                        RegisterSettingsMenuItem(mainMenu)
                    End If

                    If m_SettingsMenuItem.HasDropDownItems Then
                        m_SettingsMenuItem.DropDownItems.Add(New ToolStripSeparator)
                    End If

                    m_SettingsMenuItem.DropDownItems.Add(CStr(ResourceManager.Instance.GetResource(LocalizationGenericExtension.ToolStripDropDownItem__mnuVELDALIXRaumliste)), My.Resources.Report, AddressOf OnOpenVELDALIXExport)
                    ' The lambda calls the public method directly and ignores the menu event's
                    ' arguments.
                    m_SettingsMenuItem.DropDownItems.Add(CStr(ResourceManager.Instance.GetResource(LocalizationGenericExtension.ToolStripDropDownItem__mnuVELDALIXInventarVergl)), My.Resources.Report, Sub() VELDALIXInventarVergleich())
                End If

            End If
        Catch ex As Exception

        End Try
    End Sub

    Public Sub UpgradeElementProperties(ByVal BaseElement As ISHGBase, ByVal Values As ISHTypeDescriptor) Implements IPlugIn.UpgradeElementProperties


    End Sub
    ''' <summary>
    ''' Modal list for editing system messages; its menu entry exists only for users with write
    ''' permission.
    ''' </summary>
    Private Sub OnEditSystemMessages(ByVal sender As Object, ByVal e As EventArgs)
        Dim dlg As New FSysMsgList(m_datasource)
        dlg.ShowDialog()
    End Sub
    Private Sub OnViewSystemMessages(ByVal sender As Object, ByVal e As EventArgs)
        ShowSysMsgReminderForm()

    End Sub

    ''' <summary>
    ''' Reuses the open reminder window, or creates a new one when none exists or the old one was
    ''' disposed. Reading Handle creates the window handle if needed, so for a live form the check
    ''' passes and Show follows; BringToFront then raises an already visible window.
    ''' </summary>
    Private Sub ShowSysMsgReminderForm()

        If m_SysMsgReminderForm IsNot Nothing AndAlso m_SysMsgReminderForm.IsDisposed Then
            m_SysMsgReminderForm = New FSysMsgReminder(m_datasource)
        ElseIf m_SysMsgReminderForm Is Nothing Then
            m_SysMsgReminderForm = New FSysMsgReminder(m_datasource)
        End If

        If m_SysMsgReminderForm.Handle <> IntPtr.Zero Then
            m_SysMsgReminderForm.Show()
        End If

        m_SysMsgReminderForm.BringToFront()
    End Sub

    ''' <summary>
    ''' Fills an existing status-strip label named tlblUserInfo; if the label is missing nothing
    ''' changes. Errors are logged, not shown.
    ''' </summary>
    Private Sub AddUserInfoToMainToolbar()
        Try
            Dim statusBar As StatusStrip = CType(PlugInManager.Instance.ExtensionPoints(ISH.PlugInLib.Infrastructure.ExtensionPoints.RKVView_StatusStrip), StatusStrip)
            If statusBar.Items.ContainsKey("tlblUserInfo") Then
                Dim tlbl As ToolStripLabel = DirectCast(statusBar.Items("tlblUserInfo"), ToolStripLabel)
                Dim user As Secure.Interface.IUser = PlugInManager.Instance.SecurityProvider.CurrentUser
                Dim txt As String = CStr(ResourceManager.Instance.GetResource(LocalizationGenericExtension.ToolStripLabel__tlblUserInfo))
                ' Label text, user name, then id in parentheses: name N with id 7 gives the label
                ' text followed by N (7).
                tlbl.Text = String.Format("{0} {1} ({2})", txt, user.Name, user.ID)

            End If
        Catch ex As Exception
            LogError(GetType(GenericExtensions), "Fehler beim hinzufügen der UserInfo zur MainToolbar.", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Fills tlblCustomerInfo the same way from the RKVView.Costumer setting, which defaults to
    ''' empty.
    ''' </summary>
    Private Sub AddCustomerInfoToMainToolbar()
        Try
            Dim statusBar As StatusStrip = CType(PlugInManager.Instance.ExtensionPoints(ISH.PlugInLib.Infrastructure.ExtensionPoints.RKVView_StatusStrip), StatusStrip)
            If statusBar.Items.ContainsKey("tlblCustomerInfo") Then
                Dim tlbl As ToolStripLabel = DirectCast(statusBar.Items("tlblCustomerInfo"), ToolStripLabel)
                Dim t As String = PropertyService.Get(Of String)("RKVView.Costumer", "")
                Dim txt As String = CStr(ResourceManager.Instance.GetResource(LocalizationGenericExtension.ToolStripLabel__tlblCustomerInfo))
                tlbl.Text = String.Format("{0} {1}", txt, t)

            End If
        Catch ex As Exception
            LogError(GetType(GenericExtensions), "Fehler beim hinzufügen der CustomerInfo zur MainToolbar.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Single designer window, reused and recreated by the same rules as the reminder form.
    ''' </summary>
    Private m_ReportDesignerForm As FReportDesigner
    Private Sub OnOpenReportDesigner(ByVal sender As Object, ByVal e As EventArgs)
        ShowReportDesignerForm()
    End Sub
    Private Sub ShowReportDesignerForm()
        If m_ReportDesignerForm IsNot Nothing AndAlso m_ReportDesignerForm.IsDisposed Then
            m_ReportDesignerForm = New FReportDesigner(m_datasource)
        ElseIf m_ReportDesignerForm Is Nothing Then
            m_ReportDesignerForm = New FReportDesigner(m_datasource)
        End If

        If m_ReportDesignerForm.Handle <> IntPtr.Zero Then
            m_ReportDesignerForm.Show()
        End If

        m_ReportDesignerForm.BringToFront()
    End Sub
    ''' <summary>
    ''' Latest report window. Each ShowReportForm call replaces it, so ReportNameChanged always acts
    ''' on the newest one.
    ''' </summary>
    Dim m_report As BLL.DRARALIO.FReports
    Private Sub OnOpenReport(ByVal sender As Object, ByVal e As EventArgs)
        ShowReportForm()
    End Sub
    ''' <summary>
    ''' Opens a non-modal report window for the GENEX report set. It passes the floor ids of the
    ''' selected rooms as an array and the selected NETTOFLAECHE ids as SQL IN text. Handlers are
    ''' attached to each new window so UpdateReportDataset can change its data.
    ''' </summary>
    Private Sub ShowReportForm()
        Try
            ' Splitting on commas turns the SQL IN text into an array of separate ids.
            Dim strFids() As String = BLL.Common.ObjectKeyProvider.GetFloorIds_FromROOMs_SQLIn.Split(",")
            Dim strIDSin As String = BLL.Common.ObjectKeyProvider.GetRKVIds_FromCurrentSel_SQLIn("NETTOFLAECHE")

            Dim strReportPath As String = PlugInManager.ReportsPath

            m_report = New BLL.DRARALIO.FReports(strReportPath, "GENEX", strFids, m_datasource.Connection, strIDSin, "", BLL.DRARALIO.ReportWindowStyle.Normal, 0)
            AddHandler m_report.UpdateReportDataSetEvent, AddressOf UpdateReportDataset
            AddHandler m_report.ReportNameChangedEvent, AddressOf ReportNameChanged

            m_report.StartPosition = FormStartPosition.CenterScreen
            m_report.Show()
        Catch ex As Exception
            ShowError(GetType(GenericExtensions), ex.Message, ex)
        End Try

    End Sub

    Private Sub ReportNameChanged(sender As Object, e As EventArgs)
        Try
            m_report.SetEnabledStatusAll(True)
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Acts only for reports whose name contains Raumbuch and the FM_LIEG_T_Raumbuch dataset. It
    ''' works on a copy of the data, adds flag and image columns, and returns the copy through
    ''' e.UpdatedData. Any exception is swallowed, and UpdatedData is then left unset.
    ''' </summary>
    Private Sub UpdateReportDataset(sender As Object, e As BLL.DRARALIO.UpdateReportDataSetEventArgs)
        Try
            If e.ReportName.Contains("Raumbuch") Then

                Dim dt As DataTable = e.Data.Copy
                If e.DataSetName = "FM_LIEG_T_Raumbuch" Then
                    ' Counts rows per Col1_Col13 pair; the flags below ask whether a row's own
                    ' Col13 value occurs together with a given Col1 category.
                    Dim mydic As New Dictionary(Of String, Integer)
                    Dim countKey As String

                    For Each rowd As DataRow In dt.Rows
                        countKey = rowd("Col1").ToString() & "_" & rowd("Col13").ToString()
                        If mydic.ContainsKey(countKey) = False Then
                            mydic.Add(countKey, 0)
                        End If
                        mydic(countKey) += 1
                    Next

                    dt.Columns.Add("ImgGrundriss", GetType(Byte()))
                    dt.Columns.Add("ImgLageplan", GetType(Byte()))
                    dt.Columns.Add("KostenstelleVisible", GetType(Boolean))
                    dt.Columns.Add("MietflaecheVisible", GetType(Boolean))
                    dt.Columns.Add("FlaecheVisible", GetType(Boolean))
                    dt.Columns.Add("ElektroVisible", GetType(Boolean))
                    dt.Columns.Add("HaustechnischVisible", GetType(Boolean))
                    For Each rowd As DataRow In dt.Rows
                        Dim kostenstellekey As String = "Kosten_" & rowd("Col13").ToString()
                        Dim mietflaechekey As String = "Mietareal_" & rowd("Col13").ToString()
                        Dim NutzungKey As String = "Flächennutzung_" & rowd("Col13").ToString()
                        Dim elektrokey As String = "Elektro_" & rowd("Col13").ToString()
                        Dim heizungkey As String = "HEIZUNG_" & rowd("Col13").ToString()
                        Dim LuefungKey As String = "LÜFTUNG_" & rowd("Col13").ToString()
                        Dim SanitaerKey As String = "SANITÄR_" & rowd("Col13").ToString()
                        ' Example: rows (Kosten, R1) and (Elektro, R1) give Kosten_R1 = 1 and
                        ' Elektro_R1 = 1. Every row with Col13 R1 then gets KostenstelleVisible
                        ' and ElektroVisible True and MietflaecheVisible False. Key matching is
                        ' case-sensitive.
                        rowd("KostenstelleVisible") = mydic.ContainsKey(kostenstellekey) AndAlso mydic(kostenstellekey) > 0
                        rowd("MietflaecheVisible") = mydic.ContainsKey(mietflaechekey) AndAlso mydic(mietflaechekey) > 0
                        rowd("FlaecheVisible") = mydic.ContainsKey(NutzungKey) AndAlso mydic(NutzungKey) > 0

                        rowd("ElektroVisible") = mydic.ContainsKey(elektrokey) AndAlso mydic(elektrokey) > 0
                        ' True if any one of the three building-service categories occurs for this
                        ' Col13 value.
                        rowd("HaustechnischVisible") = (mydic.ContainsKey(heizungkey) AndAlso mydic(heizungkey) > 0) OrElse (mydic.ContainsKey(LuefungKey) AndAlso mydic(LuefungKey) > 0) OrElse (mydic.ContainsKey(SanitaerKey) AndAlso mydic(SanitaerKey) > 0)


                        ' Images are built only for rows with a non-empty Col12 and Filter equal
                        ' to 1. Col12 must parse as a Guid; otherwise Guid.Parse throws, and since
                        ' the Catch is outside the loop the whole update is dropped.
                        If IsDBNull(rowd("Col12")) = False AndAlso rowd("Col12") <> "" AndAlso rowd("Filter") = 1 Then
                            Dim rkvid As Guid = Guid.Parse(CStr(rowd("Col12")))
                            ' Defaults used when no geometry row is found: center 0,0, width 8 and
                            ' height 8 times the wholewidth ratio.
                            Dim centerPoint As New ISHPoint(0.0, 0.0)
                            Dim wholewidth As Double = 0.4925373134328358
                            ' width is an Integer, so every value assigned to it below is rounded
                            ' to a whole number.
                            Dim width As Integer = 8
                            Dim height As Double = width * wholewidth
                            Dim imgwidth As Integer = 1400
                            Dim imgheight As Double = imgwidth * height / width
                            Dim scale As Integer = 2
                            ' Reads the bounding envelope of the room geometry, where point 1 is
                            ' the minimum corner and point 3 the maximum, plus the first
                            ' annotation point, which becomes the image center.
                            Dim SQL As String = "select rl.bounding.STPointN(1).STX as MinX, rl.bounding.STPointN(1).STY as MinY, rl.bounding.STPointN(3).STX as MaxX, rl.bounding.STPointN(3).STY as MaxY, GEOMANN.STPointN(1).STX as AnnX ,"
                            ' Col13 is matched with LIKE after doubling single quotes, so % and _
                            ' in the value act as LIKE wildcards.
                            SQL &= String.Format("GEOMANN.STPointN(1).STY as AnnY ,RKV_ID from (select qrr.RKV_ID,geom.GEOM.MakeValid().STEnvelope() as bounding,geom.GEOMANN from QRR_RAUM as qrr left join rkv.T_ITEMS_GEOM geom on geom.ID = qrr.ID and geom.GEOM_TYPE='a' where qrr.RKV_ID like '{0}') as rl", rowd("Col13").ToString().Replace("'", "''"))

                            Dim dtData As DataTable = m_datasource.RunQuery(SQL)
                            If dtData IsNot Nothing Then
                                If dtData.Rows.Count > 0 Then
                                    Dim drowdata As DataRow = dtData.Rows(0)
                                    centerPoint = New ISHPoint(Double.Parse(drowdata("AnnX")), Double.Parse(drowdata("AnnY")))
                                    width = Double.Parse(drowdata("MaxX")) - Double.Parse(drowdata("MinX"))
                                    height = Double.Parse(drowdata("MaxY")) - Double.Parse(drowdata("MinY"))
                                End If
                            End If
                            ' Adds 20% to the extent and derives the image height from the
                            ' 1400-pixel width to keep the aspect ratio: a 10 by 6 extent becomes
                            ' 12 by 7.2, giving 7.2 / 12 * 1400 = 840 pixels.
                            height = height * 1.2
                            width = width * 1.2
                            imgheight = height / width * imgwidth
                            Dim bytImage As Byte() = BLL.FMWebPlan.GetPlanImageFromPoint(m_datasource, rkvid, Nothing, centerPoint, width, height, imgwidth, imgheight, False)
                            ' Overview plan at scale 2, with the same center and extent as the
                            ' floor-plan image.
                            Dim bytOverview As Byte() = BLL.FMWebPlan.GetPlanOverview(m_datasource, rkvid, Nothing, scale, centerPoint, width, height, imgwidth, imgheight)

                            rowd("ImgGrundriss") = bytImage
                            rowd("ImgLageplan") = bytOverview

                        End If

                    Next

                    e.UpdatedData = dt
                End If
            End If
        Catch ex As Exception

        End Try


    End Sub
    ''' <summary>
    ''' Exports current areas (no END_DATE) with GEWERK_ID 49 as tab-separated text with a header
    ''' row. Once the user confirms, an existing file is deleted even if the query returned no rows,
    ''' and in that case no new file is written.
    ''' </summary>
    Private Sub OnOpenVELDALIXExport(ByVal sender As Object, ByVal e As EventArgs)
        Try

            Dim SQL As String = "select rkv.GetAttValue(ar.ATTRIBUTES,'ZUSATZINFORMATION_3:') as zus3, ar.RKV_ID,ar.DWG_NAME, ar.UPDATE_DATE, ar.UPDATE_TIME, ar.UPDATE_USER " +
            "from rkv.T_ITEMS_AREA ar " +
            "where ar.GEWERK_ID=49 and END_DATE is null " +
            "order by ar.RKV_ID"

            Dim areas As DataTable = m_datasource.RunQuery(SQL)

            Dim dlgSave As New SaveFileDialog()
            dlgSave.Filter = "RKV Raumlisten (*.rkvdb)|*.rkvdb"
            If dlgSave.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                Dim fileName As String = dlgSave.FileName
                If System.IO.File.Exists(fileName) Then
                    System.IO.File.Delete(fileName)
                End If
                If areas IsNot Nothing AndAlso areas.Rows.Count > 0 Then
                    Dim b As New System.Text.StringBuilder
                    Dim headline As String = ""
                    For idy As Integer = 0 To areas.Columns.Count - 1
                        ' A tab follows each value and CRLF the last one: columns a, b, c give a
                        ' TAB b TAB c CRLF. Data rows below use the same rule.
                        headline &= areas.Columns(idy).ColumnName & If(idy = areas.Columns.Count - 1, Chr(13) & Chr(10), Chr(9))
                    Next
                    b.Append(headline)

                    For Each r As DataRow In areas.Rows
                        Dim line As String = ""
                        For idy As Integer = 0 To areas.Columns.Count - 1
                            line &= r(areas.Columns(idy)).ToString() & If(idy = areas.Columns.Count - 1, Chr(13) & Chr(10), Chr(9))
                        Next
                        b.Append(line)

                    Next

                    IO.File.WriteAllText(fileName, b.ToString(), System.Text.Encoding.UTF8)
                End If
            End If

        Catch ex As Exception
            ShowError(GetType(GenericExtensions), "Fehler beim export der Raumliste." & vbNewLine & ex.Message, ex)
        End Try
    End Sub


    ''' <summary>
    ''' Builds a six-sheet workbook that compares plan furniture in QRR_MOEBEL with the inventory
    ''' list table. All queries run before the file name is asked for; the file is saved only on OK,
    ''' and the package is disposed either way.
    ''' </summary>
    Public Sub VELDALIXInventarVergleich()
        Dim dlgSave As New SaveFileDialog()
        dlgSave.Filter = "(Excel Files|*.xls;*.xlsx;*.xlsm)"
        Using pkg As New OfficeOpenXml.ExcelPackage

            ' Sheet 1: plan items with no inventory number, or one shorter than 8 characters.
            Dim SQL As String = "select * from QRR_MOEBEL qrr " +
                        "where IsNull(qrr.Inventarnummer,'') = '' or len(qrr.Inventarnummer) < 8"
            Dim dt As DataTable = m_datasource.RunQuery(SQL)
            ' LoadFromDataTable with True writes the column names as the first row, starting at
            ' A1.
            pkg.Workbook.Worksheets.Add("Plan_keine_InventarNr").Cells("a1").LoadFromDataTable(dt, True)

            ' Sheet 2: plan items whose 8-character inventory number occurs more than once.
            SQL = "select * from QRR_MOEBEL qrr where isnull(qrr.Inventarnummer ,'') <> '' and qrr.Inventarnummer in (select Inventarnummer " +
                    "from QRR_MOEBEL qrr where isnull(qrr.Inventarnummer ,'') <> '' and len(qrr.Inventarnummer) = 8 group by Inventarnummer " +
                    "having count(inventarnummer)>1 ) order by Inventarnummer"
            dt = m_datasource.RunQuery(SQL)
            pkg.Workbook.Worksheets.Add("Plan_doppelte_InventarId").Cells("a1").LoadFromDataTable(dt, True)


            ' Sheet 3: list entries not marked ausgeschieden that match no 8-character plan
            ' number. The list value is converted to int before comparing, so leading zeros on
            ' that side are dropped.
            SQL = "select inv2021.*" +
               " from [DI].[INVENTAR_2021] inv2021 left join (select * from QRR_MOEBEL qrr where isnull(qrr.Inventarnummer ,'') <> '' and len(qrr.Inventarnummer) = 8 ) qrr on lower(convert(int,inv2021.Inventar))=convert(nvarchar(200),qrr.Inventarnummer)" +
               " where qrr.Inventarnummer is null and inv2021.zugeordnet <> 'ausgeschieden'"
            dt = m_datasource.RunQuery(SQL)
            pkg.Workbook.Worksheets.Add("Inventar_nicht_im_Plan").Cells("a1").LoadFromDataTable(dt, True)


            ' Sheet 4: plan items with an 8-character number that the list does not contain.
            SQL = "select qrr.*" +
             " from (select * from QRR_MOEBEL qrr where isnull(qrr.Inventarnummer ,'') <> '' and len(qrr.Inventarnummer) = 8 ) qrr left join [DI].[INVENTAR_2021] inv2021 on lower(convert(int,inv2021.Inventar))=convert(nvarchar(200),qrr.Inventarnummer)" +
             " where inv2021.Inventar is null "
            dt = m_datasource.RunQuery(SQL)
            pkg.Workbook.Worksheets.Add("Inventar_nicht_in_Liste").Cells("a1").LoadFromDataTable(dt, True)


            ' Sheet 5: matched items whose plan room number TUERSNR differs from the list's Raum.
            SQL = "select raum.RKV_ID as PLAN_RKV_ID, raum.TUERSNR as PLAN_RAUM, qrr.ZU_RAUM_ID, inv2021.*" +
                " from [DI].[INVENTAR_2021] inv2021 inner join (select * from QRR_MOEBEL qrr where isnull(qrr.Inventarnummer ,'') <> '' and len(qrr.Inventarnummer) = 8 ) qrr on lower(convert(int,inv2021.Inventar))=convert(nvarchar(200),qrr.Inventarnummer)" +
                " inner join QRR_RAUM raum on qrr.ZU_RAUM_ID=raum.RKV_ID where inv2021.zugeordnet <> 'ausgeschieden' and qrr.ZU_RAUM_ID <> '' and raum.TUERSNR <> inv2021.Raum order by raum.RKV_ID"
            dt = m_datasource.RunQuery(SQL)
            pkg.Workbook.Worksheets.Add("Inventar_zusammen_Raum_ungleich").Cells("a1").LoadFromDataTable(dt, True)


            ' Sheet 6: plan items with an 8-character number but no assigned room.
            SQL = "select * from QRR_MOEBEL qrr " +
                        "where isnull(qrr.Inventarnummer ,'') <> '' and len(qrr.Inventarnummer) = 8 and isnull(qrr.zu_raum_id,'')=''"
            dt = m_datasource.RunQuery(SQL)
            pkg.Workbook.Worksheets.Add("Plan_ZuRaumId_leer").Cells("a1").LoadFromDataTable(dt, True)


            If dlgSave.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                Dim fileName As String = dlgSave.FileName
                If System.IO.File.Exists(fileName) Then
                    System.IO.File.Delete(fileName)
                End If
                ' The old file was deleted above, so OpenOrCreate starts from an empty file and no
                ' bytes of a longer earlier file remain.
                Using fs As New FileStream(dlgSave.FileName, FileMode.OpenOrCreate)
                    pkg.SaveAs(fs)
                End Using
            End If
        End Using


    End Sub
#End Region


End Class
