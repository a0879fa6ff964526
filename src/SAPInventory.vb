Imports ISH
Imports ISH.ISH2DEngine
Imports ISH.ISH2DEngine.ISHDocuments
Imports ISH.ISH2DEngine.ISHGraphObjects
Imports ISH.BLL
Imports ISH.BLL.Common
Imports ISH.CollectedData
Imports ISH.ISHCollections
Imports ISH.PlugInLib
Imports ISH.XMLStructure
Imports ISH.XMLStructure.XMLDocument
Imports WeifenLuo.WinFormsUI.Docking


''' <summary>
''' SAPInventory Plugin
''' </summary>
Public Class SAPInventory
    Implements IPlugIn

    Private m_ds As ISHDataSource
    Private m_Pthread As Threading.Thread
    Private m_PluginManager As PlugInManager

    ''' <summary>
    ''' This name is also the key for the security policy checked before loading. Renaming it
    ''' changes which read permission applies.
    ''' </summary>
    Friend Const ProvidedName As String = "SAPInventar"

    ''' <summary>
    ''' Initializes a new instance of the <see cref="SAPInventory"/> class.
    ''' </summary>
    ''' <param name="ds">The ds.</param>
    Public Sub New(ds As ISHDataSource)
        ' PublishInfo runs on a worker thread and reads m_ds there, so the data source has to
        ' be set before the first document is opened.
        m_ds = ds
    End Sub

    ''' <summary>
    ''' Collecteds the data changed.
    ''' </summary>
    ''' <param name="sender">The sender.</param>
    Public Sub CollectedDataChanged(sender As Object) Implements IPlugIn.CollectedDataChanged
    End Sub

    ''' <summary>
    ''' Gets or sets the container form.
    ''' </summary>
    ''' <value>
    ''' The container form.
    ''' </value>
    Public Property ContainerForm() As Windows.Forms.Form Implements IPlugIn.ContainerForm
        Get
            Return Nothing
        End Get
        Set
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the container form menu.
    ''' </summary>
    ''' <value>
    ''' The container form menu.
    ''' </value>
    Public Property ContainerFormMenu() As System.Windows.Forms.MenuStrip Implements IPlugIn.ContainerFormMenu
        Get
            Return Nothing
        End Get
        Set
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the docking form.
    ''' </summary>
    ''' <value>
    ''' The docking form.
    ''' </value>
    Public Property DockingForm() As WeifenLuo.WinFormsUI.Docking.IDockContent Implements IPlugIn.DockingForm
        Get
            Return Nothing
        End Get
        Set
        End Set
    End Property

    ''' <summary>
    ''' Graphs the document changed.
    ''' </summary>
    ''' <param name="GraphDoc">The graph document.</param>
    Public Sub GraphDocChanged(GraphDoc As ISHGDocument) Implements IPlugIn.GraphDocChanged
    End Sub

    ''' <summary>
    ''' Initializes the container form.
    ''' </summary>
    Public Sub InitializeContainerForm() Implements IPlugIn.InitializeContainerForm
    End Sub

    ''' <summary>
    ''' Initializes the plug in.
    ''' </summary>
    ''' <param name="GraphDoc">The graph document.</param>
    ''' <param name="CurrXMLDoc">The current XML document.</param>
    ''' <returns></returns>
    Public Function InitializePlugIn(GraphDoc As ISHGDocument, CurrXMLDoc As XMLDoc) As Boolean Implements IPlugIn.InitializePlugIn
    End Function


    ''' <summary>
    ''' Occurs when the plug in is closed.
    ''' </summary>
    Public Event PlugInClosed As PlugInClosedHandler Implements IPlugIn.PlugInClosed


    ''' <summary>
    ''' Occurs when an error occurs in the plug in.
    ''' </summary>
    Public Event PlugInError As PlugInErrorHandler Implements IPlugIn.PlugInError

    ''' <summary>
    ''' Publishes the information.
    ''' </summary>
    ''' <param name="Receiver">The receiver.</param>
    ''' <param name="Sender">The sender.</param>
    ''' <param name="Key">The key.</param>
    ''' <param name="Data">The data.</param>
    Public Sub PublishInformation(Receiver As String, Sender As String, Key As String, Data As Object) Implements IPlugIn.PublishInformation
    End Sub

    ''' <summary>
    ''' Queries the information.
    ''' </summary>
    ''' <param name="Key">The key.</param>
    ''' <param name="Queried">The queried module.</param>
    ''' <param name="sender">The sender.</param>
    ''' <returns>the data</returns>
    Public Function QueryInformation(Key As String, Queried As String, sender As String) As Object Implements IPlugIn.QueryInformation
    End Function

    ''' <summary>
    ''' Selecteds the graph elements changed.
    ''' </summary>
    ''' <param name="Elements">The elements.</param>
    Public Sub SelectedGraphElementsChanged(Elements As ISHHashArrayList) Implements IPlugIn.SelectedGraphElementsChanged

    End Sub

    ''' <summary>
    ''' Shuts down plug in.
    ''' </summary>
    ''' <returns></returns>
    Public Function ShutDownPlugIn() As Boolean Implements IPlugIn.ShutDownPlugIn
        Return True
    End Function

    ''' <summary>
    ''' Upgrades the type descriptor before select.
    ''' </summary>
    ''' <param name="SelectedObject">The selected object.</param>
    Public Sub UpgradeTypeDescriptorBeforSelect(SelectedObject As ISHTypeDescriptor) Implements IPlugIn.UpgradeTypeDescriptorBeforSelect

    End Sub

    ''' <summary>
    ''' Gets or sets the plug in manager.
    ''' </summary>
    ''' <value>
    ''' The plug in manager.
    ''' </value>
    Public Property PlugInManager As PlugInManager Implements IPlugIn.PlugInManager
        Get
            Return m_PluginManager
        End Get
        Set(value As PlugInManager)
            m_PluginManager = value
        End Set
    End Property

    ''' <summary>
    ''' Files the opened.
    ''' </summary>
    ''' <param name="CurrXMLDoc">The current XML document.</param>
    Public Sub XMLDocChanged(CurrXMLDoc As XMLDoc) Implements IPlugIn.XMLDocChanged
        Try
            If m_Pthread IsNot Nothing Then
                ' Any earlier load is aborted first, and PublishInfo catches the resulting
                ' ThreadAbortException. Join waits until that thread has ended, so results
                ' from a previous document cannot be published after the new load has started.
                m_Pthread.Abort()
                m_Pthread.Join()
                m_Pthread = Nothing
            End If
            ' The query and publishing run on a separate thread, so opening a document does
            ' not wait for the database.
            m_Pthread = New Threading.Thread(AddressOf PublishInfo)
            m_Pthread.Start()

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Publishes the info.
    ''' </summary>
    Private Sub PublishInfo()
        Try
            'Query erstellen
            Dim RKVID = ISH.BLL.Common.ObjectKeyProvider.GetFloorIds_FromROOMs_SQLIn

            ' The same floor IDs come in two forms: an array for the permission check and an
            ' SQL IN list for the query.
            Dim RKVIDArr = ISH.BLL.Common.ObjectKeyProvider.GetFloorIds_FromROOMs_Arr
            'Connection has read access
            If RKVID <> String.Empty AndAlso PlugInManager.Instance.SecurityProvider.GetInheritedSecPolicyProjectDependend(SAPInventory.ProvidedName, RKVIDArr).AllowRead Then
                Dim Sql As String = "select * from t_um_inventar_sap " & vbCrLf
                ' Room keys are matched against the floor IDs on their first 14 characters
                ' only.
                Sql &= "where left(ixfms_rkvid,14) in  (" & RKVID & ")" & vbCrLf
                ' The loop below groups rows by comparing each key with the previous one. This
                ' ordering keeps all rows of one room together; without it, a room would be
                ' published in several separate batches.
                Sql &= "order by ixfms_rkvid, bezeichnung, inventarnummer"

                Dim dt As DataTable = m_ds.RunQuery(Sql)

                Dim Category = PropertyService.Get(Of String)("RKVView.SAPInventar.Category", "Inventar SAP")
                Dim z As Integer = 0
                Dim lastId As String = ""
                Dim Proplst As New Dictionary(Of String, PropertyValue)
                Dim first As Boolean = True
                For Each r As DataRow In dt.Rows
                    Dim w As String = r.Item("ixfms_rkvid")
                    ' A change of room key publishes the rows collected for the previous room.
                    ' The first-row check prevents an empty list from being published for the
                    ' initial empty key.
                    If lastId <> w AndAlso Not first Then
                        PlugInManager.PublishInformation("GarlaRen.LROOEDataCollector", "SAPInventory", lastId, Proplst)
                        z = 0
                        lastId = w
                        ' The previous dictionary has already been handed to the collector, so
                        ' a new one is started rather than clearing that one.
                        Proplst = New Dictionary(Of String, PropertyValue)
                    End If
                    first = False
                    ' The counter restarts for each room, which keeps the names unique within
                    ' a room's dictionary. For example, the third row with description " Desk
                    ' " and number 4711 becomes SAPDesc2 = "Desk (4711)".
                    Dim p As New PropertyValue("SAPDesc" & z, r.Item("bezeichnung").ToString.Trim & " (" & r.Item("inventarnummer").ToString & ")", "Inventar", Category, "", GetType(String).FullName)
                    Proplst.Add(p.Name, p)
                    lastId = w
                    z = z + 1
                Next
                ' The last room is only published here, after the loop. An empty result
                ' publishes nothing.
                If Proplst.Count > 0 Then
                    PlugInManager.PublishInformation("GarlaRen.LROOEDataCollector", "SAPInventory", lastId, Proplst)
                    ' This receiver is notified once, after every room has been published, and
                    ' gets no key or data.
                    PlugInManager.PublishInformation("Eigenschaftenfärbung", "SAPInventory", Nothing, Nothing)
                End If
            End If
        Catch ex As Threading.ThreadAbortException

        Catch ex As Exception
            LogHandler.LogError(GetType(SAPInventory), "Fehler beim publizieren der SAP Inventar Daten.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Upgrades the element properties.
    ''' </summary>
    ''' <param name="BaseElement">The base element.</param>
    ''' <param name="Values">The values.</param>
    Public Sub UpgradeElementProperties(BaseElement As ISHGBase, Values As ISHTypeDescriptor) Implements IPlugIn.UpgradeElementProperties

    End Sub

End Class
