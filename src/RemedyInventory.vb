' Implements a plug-in that publishes inventory data for each location after the XML document
' changes, when a setting enables it. XMLDocChanged is the only member that starts work. It stops
' any earlier run and starts PublishInfo on a new background thread. PublishInfo queries the data
' source given to the constructor, limited to the floors from ObjectKeyProvider, and groups the
' rows by RKV_ID. It sends each group as a property dictionary through the plug-in manager, then
' sends one status notification.
Imports System
Imports System.Data
Imports System.Drawing.Printing
Imports ISH.ISH2DEngine
Imports ISH.ISHCollections
Imports ISH.ISH2DEngine.ISHDocuments
Imports ISH.ISH2DEngine.ISHGraphObjects
Imports System.Threading
Imports ISH.XMLStructure
Imports ISH.XMLStructure.XMLDocument
Imports ISH.XMLStructure.XMLAttribute
Imports ISH.PlugInLib
Imports System.Windows.Forms
Imports WeifenLuo.WinFormsUI.Docking
Imports ISH.BLL
Imports ISH.BLL.Common
Imports ISH


Public Class RemedyInventory : Implements ISH.PlugInLib.IPlugIn

    ''' <summary>
    ''' Data source set in the constructor; PublishInfo runs its query against it, so it must be set
    ''' before a publish is triggered.
    ''' </summary>
    Private m_ds              as ISHDataSource

    Public Event PlugInClosed As ISH.PlugInLib.PlugInClosedHandler Implements ISH.PlugInLib.IPlugIn.PlugInClosed

    Public Event PlugInError As ISH.PlugInLib.PlugInErrorHandler Implements ISH.PlugInLib.IPlugIn.PlugInError

    ''' <summary>
    ''' Publishing thread started by the last XMLDocChanged; kept so the next change can stop it
    ''' first.
    ''' </summary>
    Private m_Pthread           As Threading.Thread
    Private m_PluginManager     As PlugInLib.PlugInManager
    ''' <summary>
    ''' Name passed to the security provider to check read rights for the floors being queried.
    ''' </summary>
    Friend Const ProvidedName = "SAPInventar"


    Public Sub New(ds as ISHDataSource)
     
        m_ds = ds
    End Sub

    Public Sub CollectedDataChanged(ByVal sender As Object) Implements PlugInLib.IPlugIn.CollectedDataChanged


    End Sub

    Public Property ContainerForm() As System.Windows.Forms.Form Implements PlugInLib.IPlugIn.ContainerForm
        Get
        End Get
        Set(value As System.Windows.Forms.Form)
        End Set
    End Property

    Public Property ContainerFormMenu() As System.Windows.Forms.MenuStrip Implements PlugInLib.IPlugIn.ContainerFormMenu
        Get
        End Get
        Set(value As System.Windows.Forms.MenuStrip)
        End Set
    End Property

    Public Property DockingForm() As WeifenLuo.WinFormsUI.Docking.IDockContent Implements PlugInLib.IPlugIn.DockingForm
        Get
        End Get
        Set(value As WeifenLuo.WinFormsUI.Docking.IDockContent)
        End Set
    End Property

    Public Sub GraphDocChanged(ByVal GraphDoc As ISH.ISH2DEngine.ISHDocuments.ISHGDocument) Implements PlugInLib.IPlugIn.GraphDocChanged

    End Sub

    Public Sub InitializeContainerForm() Implements PlugInLib.IPlugIn.InitializeContainerForm

    End Sub

    Public Function InitializePlugIn(ByVal GraphDoc As ISH.ISH2DEngine.ISHDocuments.ISHGDocument, ByVal CurrXMLDoc As ISH.XMLStructure.XMLDocument.XMLDoc) As Boolean Implements PlugInLib.IPlugIn.InitializePlugIn


    End Function


    Public Sub PublishInformation(ByVal Receiver As String, ByVal Sender As String, ByVal Key As String, ByVal Data As Object) Implements PlugInLib.IPlugIn.PublishInformation

    End Sub

    Public Function QueryInformation(ByVal Key As String, ByVal Queried As String, ByVal sender As String) As Object Implements PlugInLib.IPlugIn.QueryInformation

    End Function


    Public Sub SelectedGraphElementsChanged(ByVal Elements As ISH.ISHCollections.ISHHashArrayList) Implements PlugInLib.IPlugIn.SelectedGraphElementsChanged


    End Sub

    ''' <summary>
    ''' Reports shutdown as allowed without touching the publishing thread.
    ''' </summary>
    Public Function ShutDownPlugIn() As Boolean Implements PlugInLib.IPlugIn.ShutDownPlugIn
        Return True
    End Function

    Public Sub UpgradeTypeDescriptorBeforSelect(ByVal SelectedObject As ISH.XMLStructure.ISHTypeDescriptor) Implements PlugInLib.IPlugIn.UpgradeTypeDescriptorBeforSelect


    End Sub

    ''' <summary>
    ''' Manager that PublishInfo sends each location's dictionary and the final status notification
    ''' through.
    ''' </summary>
    Public Property PlugInManager As ISH.PlugInLib.PlugInManager Implements ISH.PlugInLib.IPlugIn.PlugInManager
        Get
            Return m_PluginManager
        End Get
        Set(value As ISH.PlugInLib.PlugInManager)
            m_PluginManager = value
        End Set
    End Property

    ''' <summary>
    ''' Any exception here, including a failed settings read or thread start, is swallowed, so a
    ''' document change never fails because of this plug-in.
    ''' </summary>
    Public Sub XMLDocChanged(ByVal CurrXMLDoc As ISH.XMLStructure.XMLDocument.XMLDoc) Implements PlugInLib.IPlugIn.XMLDocChanged
        Try
            If PropertyService.Get(Of Boolean)("RKVView.GenericExtensions.PublishREMEDY", False) Then
                If m_Pthread IsNot Nothing Then
                    ' Abort raises ThreadAbortException in PublishInfo, which is caught there, and
                    ' Join waits for it to end, so only one publishing thread runs at a time.
                    m_Pthread.Abort()
                    m_Pthread.Join()
                    m_Pthread = Nothing
                End If
                ' A background thread does not keep the process alive if the application exits
                ' mid-query.
                m_Pthread = new Threading.Thread(AddressOf PublishInfo) With {.IsBackground = True}
                m_Pthread.Start()
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub PublishInfo()

        Try
            ' The floor list is inserted directly into the SQL IN clause; an empty list means
            ' there are no floors, and the method exits before querying.
            Dim FloorkeyList As String = ObjectKeyProvider.GetFloorIds_FromROOMs_SQLIn()
            Dim FloorkeyListArr() As String = ObjectKeyProvider.GetFloorIds_FromROOMs_Arr()
            If FloorkeyList = String.Empty Then Exit Sub
            ' Read permission is checked once for all floors together; if it is denied, nothing is
            ' published.
            If PlugInManager.Instance.SecurityProvider.GetInheritedSecPolicyProjectDependend(ProvidedName, FloorkeyListArr).AllowRead = False Then
                Exit Sub
            End If

            dim sql as String = "select tel.vorname,tel.nachname,"&vbCrLf
            sql +="r.BARCODE,r.NODENAME,r.SERIENNUMMER,r.TYPE,r.KATEGORIE,r.STANDORTL,r.ANMERKUNG,rm.BENUTZERCODE,"&vbCrLf
            sql +="tel.Klappe, ap.RKV_ID"&vbCrLf
            sql +="from T_PVADW_REMEDY_MITARBEITER as rm"&vbCrLf
            sql +="inner join T_PVADW_REMEDY as r on rm.PCNN = r.NODENAME"&vbCrLf
            ' The employee id is the user code from its fourth character on, zero-padded to seven
            ' digits: 'ABC123' gives '123', then '0000000123', then right 7 gives '0000123'.
            sql +="inner join T_telvz_vwMitarbeiterErw as tel on tel.Id = right('0000000' + SUBSTRING(rm.BENUTZERCODE,4,100),7)"&vbCrLf
            sql +="--inner join T_FM_BELEGPERS as db on tel.Id = db.PNR"&vbCrLf
            sql +="--inner join T_FM_VERSION as vers on db.VERSION_ID = vers.ID and 2=vers.BER_ID and 1=Bestand"&vbCrLf
            sql +="inner join T_FM_BELEG_APKLAPPEN_ZUWEISUNG as ap on tel.Klappe = ap.Klappe --and db.RKV_ID = LEFT(ap.RKV_ID,10)"&vbCrLf
            sql +="inner join T_ITEMS_POINT as itemsp on ap.RKV_ID = itemsp.RKV_ID"&vbCrLf
            ' Keeps only point items with no end date and the fixed trade id, drops the literal
            ' 'RAUMNR_DESK', and requires a non-empty Klappe.
            sql +="where (itemsp.END_DATE is null and itemsp.GEWERK_ID=196) and ap.RKV_ID <> 'RAUMNR_DESK'  and LEN(ISNULL(tel.klappe,''))>0"&vbCrLf
            ' The first 14 characters of RKV_ID identify the floor and are matched against the
            ' floor list.
            sql +="and left(ap.RKV_ID,14) in (" & FloorkeyList & ")"&vbCrLf
            ' Rows of one location come together, so that each location is published once.
            sql +="order by ap.RKV_ID,tel.Vorname + '_' + tel.Nachname + '_' + rm.BENUTZERCODE,r.NODENAME"&vbCrLf

            

            Dim data as DataTable = m_ds.RunQuery(sql)
            ' Display category for every published property, read from settings with a default.
            Dim REMEDYGroup As String = PropertyService.Get(Of String)("RKVView.REMEDYInventar.Category", "Remedy Daten")
            ' Numbers the entries within one location so their property names stay distinct; it
            ' restarts at 0 for each location.
            Dim countrow as Integer = 0
            Dim laststandort as String = ""
            Dim properties as Dictionary(Of  String, PropertyValue) = new dictionary(Of String, Propertyvalue)
            ' Prevents publishing an empty dictionary before the first row has been collected.
            Dim firstrow As Boolean = True
            for each row as DataRow in data.Rows
                Dim newstandort As String = CStr(row("RKV_ID"))
                ' A location is published when RKV_ID changes between consecutive rows; the query
                ' orders by RKV_ID, so all of its rows are collected together.
                If laststandort <> newstandort AndAlso firstrow = False  Then
                    'Daten veröffentlichen
                    PlugInManager.PublishInformation("GarlaRen.DRARALIODataCollector","REMEDYInventory",laststandort, properties)

                    ' Starting a fresh dictionary and counter means the next location does not
                    ' reuse the previous location's entries.
                    countrow = 0
                    laststandort = newstandort
                    properties = new dictionary(Of String, Propertyvalue)
                End If
                firstrow = False
                ' Builds text such as 'PC - Desktop (N1)' from KATEGORIE 'PC', TYPE ' Desktop '
                ' and NODENAME 'N1'.
                dim key as String = row("KATEGORIE") & " - " & row("TYPE").ToString.Trim & " (" & row("NODENAME").ToString & ")"
                ' Removes line breaks so the description stays on one line.
                key = key.Replace(vbCr, "").Replace(vbLf, "")
                Dim prop2 as PropertyValue
                ' Name example: 'REMEDYDesc_PC_0', then 'REMEDYDesc_PC_1'; a repeated name would
                ' make Add throw, which the general catch logs, ending this run.
                prop2 =  new PropertyValue("REMEDYDesc_"&row("KATEGORIE").ToString & "_" & CStr(countrow), key, "Inventar", REMEDYGroup, "", GetType(String).FullName)
                properties.add(prop2.Name, prop2)
                ' Only the first row of a location sets REMEDYNode, so the node comes from the row
                ' that sorts first by person and then NODENAME.
                If countrow = 0 Then
                    prop2 =  new PropertyValue("REMEDYNode", row("NODENAME").ToString, "Node", REMEDYGroup, "", GetType(String).FullName)
                    properties.add(prop2.Name, prop2)
                End If
                laststandort = newstandort
                countrow += 1
            Next

            ' Sends the last location, which the loop never flushes; with no rows, neither it nor
            ' the status notification is sent.
            If properties.Count > 0 Then
                'Daten veröffentlichen
                PlugInManager.PublishInformation("GarlaRen.DRARALIODataCollector","REMEDYInventory",laststandort, properties)
                'Update Status
                PlugInManager.PublishInformation("Eigenschaftenfärbung","REMEDYInventory",Nothing, Nothing)
            End If
        Catch ex As Threading.ThreadAbortException
         
        Catch ex As Exception
            ' Other failures are logged, and the rest of the run is skipped.
            LogHandler.LogError(GetType(RemedyInventory), "Error while publishing values.", ex)
        End Try
        
    End Sub

    Public Sub UpgradeElementProperties(ByVal BaseElement As ISH.ISH2DEngine.ISHGraphObjects.ISHGBase, ByVal Values As ISH.XMLStructure.ISHTypeDescriptor) Implements PlugInLib.IPlugIn.UpgradeElementProperties
        
    End Sub

End Class
