' Fetches organisational-unit and room-category data for the rooms on the current floors and
' publishes it per room through the plug-in manager. Each XML document change starts a background
' thread, stopping any previous one first. PublishInfo turns the floor ids into a database query
' through the data source given to the constructor, checks read rights, and groups the ordered
' result rows by room id. Each room's group becomes one dictionary of property values. Most other
' interface members are empty.
Imports ISH
Imports ISH.ISH2DEngine.ISHDocuments
Imports ISH.ISH2DEngine.ISHGraphObjects
Imports ISH.PlugInLib
Imports ISH.XMLStructure
Imports ISH.XMLStructure.XMLDocument
Public Class PitFM_OE
    Implements IPlugIn

    ''' <summary>
    ''' Data source passed to the constructor; PublishInfo runs its query through it on the worker
    ''' thread.
    ''' </summary>
    Private m_ds As ISHDataSource

    Public Sub New(ByVal ds As ISHDataSource)
        m_ds = ds
    End Sub

    Public Sub CollectedDataChanged(ByVal sender As Object) Implements IPlugIn.CollectedDataChanged
    End Sub

    Public Property ContainerForm() As Form Implements IPlugIn.ContainerForm
        Get

        End Get
        Set(ByVal value As Form)

        End Set
    End Property

    Public Property ContainerFormMenu() As MenuStrip Implements IPlugIn.ContainerFormMenu
        Get

        End Get
        Set(ByVal value As MenuStrip)

        End Set
    End Property

    Public Property DockingForm() As WeifenLuo.WinFormsUI.Docking.IDockContent Implements IPlugIn.DockingForm
        Get

        End Get
        Set(ByVal value As WeifenLuo.WinFormsUI.Docking.IDockContent)

        End Set
    End Property

    Public Sub GraphDocChanged(ByVal GraphDoc As ISH.ISH2DEngine.ISHDocuments.ISHGDocument) Implements IPlugIn.GraphDocChanged
    End Sub

    Public Sub InitializeContainerForm() Implements IPlugIn.InitializeContainerForm
    End Sub

    Public Function InitializePlugIn(ByVal GraphDoc As ISH.ISH2DEngine.ISHDocuments.ISHGDocument, ByVal CurrXMLDoc As XMLDoc) As Boolean Implements IPlugIn.InitializePlugIn

    End Function

    Public Event PlugInClosed As PlugInClosedHandler Implements IPlugIn.PlugInClosed
    Public Event PlugInError As PlugInErrorHandler Implements IPlugIn.PlugInError
    ''' <summary>
    ''' Identifies this plug-in as the sender of every publish and as the key for the security
    ''' policy lookup.
    ''' </summary>
    Friend Const ProvidedName As String = "PitFMOE"

    ''' <summary>
    ''' The one worker thread running PublishInfo, if any; XMLDocChanged replaces it so that only
    ''' one publish runs at a time.
    ''' </summary>
    Private m_Pthread As Threading.Thread
    Public Sub PublishInformation(ByVal Receiver As String, ByVal Sender As String,
                                  ByVal Key As String, ByVal Data As Object) Implements IPlugIn.PublishInformation

    End Sub

    Public Function QueryInformation(ByVal Key As String, ByVal Queried As String, ByVal sender As String) As Object Implements IPlugIn.QueryInformation

    End Function

    Public Sub SelectedGraphElementsChanged(ByVal Elements As ISH.ISHCollections.ISHHashArrayList) Implements IPlugIn.SelectedGraphElementsChanged
    End Sub

    Public Function ShutDownPlugIn() As Boolean Implements IPlugIn.ShutDownPlugIn
        Return True
    End Function

    Public Sub UpgradeTypeDescriptorBeforSelect(ByVal SelectedObject As ISHTypeDescriptor) Implements IPlugIn.UpgradeTypeDescriptorBeforSelect
    End Sub

    ''' <summary>
    ''' Auto-implemented; PublishInfo sends every result through the manager stored here.
    ''' </summary>
    Property PlugInManager As PlugInManager Implements IPlugIn.PlugInManager

    ''' <summary>
    ''' Nothing happens unless the PublishPitFM setting is true, which is read again on every
    ''' document change. Any exception here is swallowed.
    ''' </summary>
    Public Sub XMLDocChanged(ByVal CurrXMLDoc As XMLDoc) Implements IPlugIn.XMLDocChanged
        Try
            If PropertyService.Get(Of Boolean)("RKVView.GenericExtensions.PublishPitFM", False) = True Then
                ' A run still going for the previous document is aborted and joined before a new
                ' one starts. The abort ends up in PublishInfo's silent ThreadAbortException
                ' handler, so it is not logged.
                If m_Pthread IsNot Nothing Then
                    m_Pthread.Abort()
                    m_Pthread.Join()
                    m_Pthread = Nothing
                End If
                m_Pthread = New Threading.Thread(AddressOf PublishInfo)
                m_Pthread.Start()
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub PublishInfo()
        Try

            ' The same floor ids come in two forms: a ready-made SQL IN list for the query and an
            ' array for the security lookup.
            Dim floorids As String = BLL.Common.ObjectKeyProvider.GetFloorIds_FromROOMs_SQLIn()
            Dim ids() As String = BLL.Common.ObjectKeyProvider.GetFloorIds_FromROOMs_Arr()

            ' With no floor ids the query would have an empty IN list, so the method does nothing.
            If floorids <> String.Empty Then
                Dim secPolicy As Secure.Interface.SecurityPolicy =
               PlugInManager.Instance.SecurityProvider.GetInheritedSecPolicyProjectDependend(ProvidedName, ids)
                If secPolicy.AllowRead = True Then

                    Dim qry As String = "select ra.raum_planid as ixfms_rkvid,oe.oe_name,ra.DIN13080_Nr,ra.DIN13080_Name,ra.Raum_Kategorie,ra.Raum_KategorieUnterteilung" + vbCrLf
                    qry += "from [fmserver.example].pitfm.pitfm.rkv_raeume as ra" + vbCrLf
                    qry += "inner join [fmserver.example].pitfm.pitfm.rkv_oe as OE on ra.oe_pitid = oe.oe_pitid" + vbCrLf
                    ' A room belongs to a floor when the first 14 characters of its plan id equal
                    ' one of the floor ids.
                    qry += "where left(ra.raum_planid,14) in (" & floorids & ")" + vbCrLf
                    qry += "order by ra.raum_planid"

                    Dim dt As DataTable = m_ds.RunQuery(qry)

                    Dim PubName As String = "PitFM Organisationseinheiten"
                    Dim PubGroup As String = "Flächenutzung"

                    ' A change of rkvid publishes the collected dictionary and starts a new one;
                    ' the query orders by room, so each room's rows arrive together.
                    Dim count As Integer = 0
                    Dim lastkey As String = ""
                    Dim dic As New Dictionary(Of String, ISH.PropertyValue)
                    ' Stops the first row from publishing the still-empty dictionary under the
                    ' initial empty lastkey.
                    Dim first As Boolean = True

                    For Each row As DataRow In dt.Rows

                        Dim rkvid As String = row("ixfms_rkvid")

                        ' Example with rows A, A, B: when B arrives, A's dictionary with suffixes
                        ' 0 and 1 (ten entries) is sent. Then count restarts at 0 for B.
                        If lastkey <> rkvid AndAlso first = False Then
                            PlugInManager.PublishInformation("GarlaRen.LROOEDataCollector", ProvidedName, lastkey, dic)
                            count = 0
                            lastkey = rkvid
                            dic = New Dictionary(Of String, ISH.PropertyValue)
                        End If
                        first = False

                        ' Each row adds five properties whose names end in the row's index within
                        ' its room, so keys never collide within one dictionary.
                        Dim pv As ISH.PropertyValue = New ISH.PropertyValue("PitFM_OE_" & count, row("oe_name").ToString.Trim, "Organisationseinheit", PubName, "", GetType(String).FullName)
                        dic.Add(pv.Name, pv)

                        pv = New ISH.PropertyValue("PitFM_DINNr_" & count, row("DIN13080_Nr").ToString.Trim, "DIN13080 Nummer", PubGroup, "", GetType(String).FullName)
                        dic.Add(pv.Name, pv)

                        pv = New ISH.PropertyValue("PitFM_DINName_" & count, row("DIN13080_Name").ToString.Trim, "DIN13080 Name", PubGroup, "", GetType(String).FullName)
                        dic.Add(pv.Name, pv)

                        pv = New ISH.PropertyValue("PitFM_RKat_" & count, row("Raum_Kategorie").ToString.Trim, "Raum Kategorie", PubGroup, "", GetType(String).FullName)
                        dic.Add(pv.Name, pv)

                        pv = New ISH.PropertyValue("PitFM_RKatUnter_" & count, row("Raum_KategorieUnterteilung").ToString.Trim, "Raum Kategorie Unterteilung", PubGroup, "", GetType(String).FullName)
                        dic.Add(pv.Name, pv)

                        ' Set after every row so that lastkey holds the last room id when the loop
                        ' ends.
                        lastkey = rkvid
                        count += 1
                    Next

                    ' The last room is never flushed inside the loop, so it is sent here. Then a
                    ' second receiver is notified with no key and no data. With zero rows, neither
                    ' call is made.
                    If dic.Count > 0 Then
                        PlugInManager.PublishInformation("GarlaRen.LROOEDataCollector", ProvidedName, lastkey, dic)
                        PlugInManager.PublishInformation("Eigenschaftenfärbung", ProvidedName, Nothing, Nothing)
                    End If
                End If
            End If

        Catch ex As Threading.ThreadAbortException

        Catch ex As Exception
            ' All other failures, in the query, the security lookup or a publish, are logged, and
            ' the thread ends without any further publishing.
            ISH.LogHandler.LogError(GetType(PitFM_OE), "Error while pulishing values.", ex)
        End Try
    End Sub

    Public Sub UpgradeElementProperties(BaseElement As ISHGBase, Values As ISHTypeDescriptor) Implements IPlugIn.UpgradeElementProperties

    End Sub
End Class
