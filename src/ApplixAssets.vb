' A plug-in that, each time the XML document changes, reads asset inventory rows from the database
' on a background thread and publishes them room by room to other plug-ins. XMLDocChanged stops
' any running worker and starts PublishInfo. PublishInfo reads a ";"-separated mode setting and,
' for each recognised mode, runs one of two publishers. Each publisher queries the floors taken
' from the current rooms, checks read rights first, groups rows by room and sends each room's
' dictionary of PropertyValue entries to "GarlaRen.DRARALIODataCollector", then sends an empty
' notice to "Eigenschaftenfärbung". The data source comes from the constructor. The manager used
' for publishing is set through the PlugInManager property.
Imports ISH.XMLStructure
Imports ISH.PlugInLib
Imports ISH.ISH2DEngine.ISHDocuments
Imports ISH.ISH2DEngine.ISHGraphObjects
Imports ISH.ISHCollections
Imports ISH.BLL
Imports ISH
Imports Secure.Interface
Imports ISH.Base64
Imports System.Drawing.Imaging
Imports System.Data.SqlClient
Imports RKVView.BLL
Imports ISH.Forms

Public Class ApplixAssets
    Implements ISH.PlugInLib.IPlugIn
#Region "Privates"
    ''' <summary>
    ''' Set once by the constructor; its only use is RunQuery inside the two publishers, which run
    ''' on the worker thread.
    ''' </summary>
    Private m_ds As ISHDataSource
#End Region

#Region "Events"
    Public Event PlugInClosed As PlugInClosedHandler Implements IPlugIn.PlugInClosed
    Public Event PlugInError As PlugInErrorHandler Implements IPlugIn.PlugInError
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Holds at most one worker running PublishInfo; XMLDocChanged replaces it on every document
    ''' change.
    ''' </summary>
    Private m_Pthread As System.Threading.Thread
    ''' <summary>
    ''' Backing field of the PlugInManager property; the publishers call PublishInformation through
    ''' that property, so it must be assigned before a document change starts a worker.
    ''' </summary>
    Private m_PluginManager As PlugInManager

    ''' <summary>
    ''' Used as the key when asking the security provider for the read policy, so both publishers
    ''' share one set of rights.
    ''' </summary>
    Friend Const ProvidedName As String = "Applixdaten"

    Public Sub New(ByVal ds As ISHDataSource)
        m_ds = ds
    End Sub

#End Region

#Region "Required Implementations"

#End Region

#Region "Public methods"

    Public Sub CollectedDataChanged(ByVal sender As Object) Implements PlugInLib.IPlugIn.CollectedDataChanged

    End Sub

    Public Property ContainerForm As System.Windows.Forms.Form Implements PlugInLib.IPlugIn.ContainerForm
        Get
            Return Nothing
        End Get
        Set(ByVal value As System.Windows.Forms.Form)
        End Set
    End Property

    Public Property ContainerFormMenu As System.Windows.Forms.MenuStrip Implements IPlugIn.ContainerFormMenu
        Get
            Return Nothing
        End Get
        Set(ByVal value As System.Windows.Forms.MenuStrip)

        End Set
    End Property

    Public Property DockingForm As WeifenLuo.WinFormsUI.Docking.IDockContent Implements PlugInLib.IPlugIn.DockingForm
        Get
            Return Nothing
        End Get
        Set(ByVal value As WeifenLuo.WinFormsUI.Docking.IDockContent)

        End Set
    End Property

    Public Sub GraphDocChanged(ByVal GraphDoc As ISHGDocument) Implements PlugInLib.IPlugIn.GraphDocChanged
    End Sub

    Public Sub InitializeContainerForm() Implements PlugInLib.IPlugIn.InitializeContainerForm
    End Sub

    ''' <summary>
    ''' No Return statement is reached, so by the VB rules for Boolean functions this returns False.
    ''' </summary>
    Public Function InitializePlugIn(ByVal GraphDoc As ISHGDocument, ByVal CurrXMLDoc As ISH.XMLStructure.XMLDocument.XMLDoc) As Boolean Implements PlugInLib.IPlugIn.InitializePlugIn
    End Function


    Public Sub PublishInformation(ByVal Receiver As String, ByVal Sender As String, ByVal Key As String, ByVal Data As Object) Implements PlugInLib.IPlugIn.PublishInformation

    End Sub

    ''' <summary>
    ''' Returns Nothing for every key, because the function body is empty.
    ''' </summary>
    Public Function QueryInformation(ByVal Key As String, ByVal Queried As String, ByVal sender As String) As Object Implements PlugInLib.IPlugIn.QueryInformation

    End Function

    Public Sub SelectedGraphElementsChanged(ByVal Elements As ISHHashArrayList) Implements PlugInLib.IPlugIn.SelectedGraphElementsChanged

    End Sub

    ''' <summary>
    ''' Reports success without touching m_Pthread, so a running worker is not stopped here.
    ''' </summary>
    Public Function ShutDownPlugIn() As Boolean Implements PlugInLib.IPlugIn.ShutDownPlugIn
        Return True
    End Function

    Public Sub UpgradeTypeDescriptorBeforSelect(ByVal SelectedObject As ISH.XMLStructure.ISHTypeDescriptor) Implements PlugInLib.IPlugIn.UpgradeTypeDescriptorBeforSelect

    End Sub

    Public Property PlugInManager As PlugInManager Implements PlugInLib.IPlugIn.PlugInManager
        Get
            Return m_PluginManager
        End Get
        Set(ByVal value As PlugInManager)
            m_PluginManager = value
        End Set
    End Property
    ''' <summary>
    ''' Abort then Join makes the old worker finish before a new one starts, so two publishers never
    ''' run at once. Both publishers catch ThreadAbortException, so an aborted run ends without
    ''' logging. Any error while stopping or starting is swallowed.
    ''' </summary>
    Public Sub XMLDocChanged(ByVal CurrXMLDoc As ISH.XMLStructure.XMLDocument.XMLDoc) Implements PlugInLib.IPlugIn.XMLDocChanged
        Try
            If m_Pthread IsNot Nothing Then
                m_Pthread.Abort()
                m_Pthread.Join()
                m_Pthread = Nothing
            End If


            m_Pthread = New System.Threading.Thread(New System.Threading.ThreadStart(AddressOf PublishInfo))
            m_Pthread.Start()

        Catch ex As Exception
        End Try
    End Sub


    Private Sub PublishInfo()
        ' The setting is read again on every run; when it is absent, only the "draralio" mode
        ' runs.
        Dim publishConfig = PropertyService.Get(Of String)("RKVView.ApplixAssets.Mode", "draralio")
        ' Entries are not trimmed, so " torretec" would match neither mode. Unknown entries are
        ' skipped, and a mode listed twice runs twice, in list order.
        Dim modes As String() = publishConfig.Split(";")
        For Each mode_ In modes
            ' Category used when the entry has no parenthesised part.
            Dim desc = "Inventar EDV"
            ' Example: "torretec(EDV Geräte)" gives the mode "torretec" and the category "EDV
            ' Geräte".
            If mode_.Contains("(") Then
                desc = mode_.Substring(mode_.IndexOf("(") + 1).TrimEnd(")")
                mode_ = mode_.Substring(0, mode_.IndexOf("("))
            End If
            ' Modes are compared case-insensitively via ToLower.
            If mode_.ToLower = "draralio" Then
                PublishInfo_DRARALIO(desc)
            ElseIf mode_.ToLower = "torretec" Then
                PublishInfo_TORRETEC(desc)
            End If
        Next
    End Sub

    ''' <summary>
    ''' DRARALIO: applix_assets
    ''' </summary>
    Private Sub PublishInfo_DRARALIO(ByVal categoryName As String)
        Try
            ' The SQL IN-list form goes into the query text, and the array form goes to the
            ' security check; both describe the same floors.
            Dim floorIdsIn = ISH.BLL.Common.ObjectKeyProvider.GetFloorIds_FromROOMs_SQLIn
            Dim floorIds() As String = ISH.BLL.Common.ObjectKeyProvider.GetFloorIds_FromROOMs_Arr


            Dim rightPolicy As ISecurityPolicy = ISH.PlugInLib.PlugInManager.Instance.SecurityProvider.GetInheritedSecPolicyProjectDependend(ApplixAssets.ProvidedName, floorIds)
            ISH.LogHandler.LogDebug(GetType(ApplixAssets), "Publish ApplixAssets GesIds:" & Join(floorIds, ", ") & " , Rights: " & rightPolicy.ToString)
            ' An empty IN list would produce invalid SQL, so nothing is queried or published when
            ' no floors are found or read is denied.
            If rightPolicy.AllowRead AndAlso floorIdsIn <> String.Empty Then

                Dim sql As String = ""
                ' Assets are matched to occupancy records by logon_id = 'P' + pnr + dvernr under
                ' one case-insensitive collation. Only records of versions with ber_id 2 and
                ' nonzero bestand, a positive raumnr and apfrei 0 count. Ordering by raum_id keeps
                ' each room's rows together, which the grouping loop depends on.
                sql &= "select * from applix_assets " & vbNewLine
                sql &= "inner Join" & vbNewLine
                sql &= "(" & vbNewLine
                sql &= "		select t_fm_belegpers.*, dbr.rkv_id as raum_id from t_fm_belegpers " & vbNewLine
                sql &= "		inner join t_fm_version on t_fm_version.id=t_fm_belegpers.version_id and t_fm_version.ber_id=2" & vbNewLine
                sql &= "		inner join t_fm_belegpers_raum as dbr on t_fm_belegpers.raumnr=dbr.raumnr and t_fm_belegpers.version_id=dbr.version_id" & vbNewLine
                sql &= "		where t_fm_version.bestand <> 0 and t_fm_belegpers.raumnr > 0 and t_fm_belegpers.apfrei=0 " & vbNewLine
                sql &= ") as db" & vbNewLine
                sql &= "on logon_id collate Latin1_General_CI_AS = ('P' + db.pnr + db.dvernr) collate Latin1_General_CI_AS" & vbNewLine
                sql &= "where left(raum_id,14) in (" & floorIdsIn & ") order by raum_id, ident desc, asset_category, bezeichnung desc"

                Dim qr = m_ds.RunQuery(sql)

                ' i numbers the property names within one room, and changeSet collects the current
                ' room's entries. isInit marks the first row, so that no empty set is published
                ' before it.
                Dim i As Integer = 0
                Dim currRoomId As String = ""
                Dim changeSet As New Dictionary(Of String, PropertyValue)
                Dim isInit As Boolean = True
                For Each row As DataRow In qr.Rows
                    Dim roomId As String = row("raum_id")
                    ' Trace for rows in rooms A, A, B: the first A row sets currRoomId and becomes
                    ' APXLDesc0, and the second becomes APXLDesc1. The B row publishes A's two
                    ' entries, then restarts at APXLDesc0 for B.
                    If currRoomId <> roomId Then
                        If Not isInit Then
                            PlugInManager.PublishInformation("GarlaRen.DRARALIODataCollector", "ApplixAssets_DRARALIO", currRoomId, changeSet)
                            PlugInManager.PublishInformation("Eigenschaftenfärbung", "ApplixAssets_DRARALIO", Nothing, Nothing)

                            i = 0
                            currRoomId = roomId
                            changeSet = New Dictionary(Of String, PropertyValue)
                        ElseIf isInit Then
                            currRoomId = roomId
                        End If
                    End If
                    isInit = False


                    ' The text looks like "category - name (number)". The row's Ident is passed as
                    ' the third argument.
                    Dim val As New PropertyValue("APXLDesc" & i.ToString, row("asset_category").ToString.Trim & " - " & row("bezeichnung").ToString.Trim & " (" & row("lrg_rz_inf_nr").ToString & ")", row("Ident").ToString, categoryName, "", GetType(String).FullName)
                    ' Add would throw on a repeated key, but i grows on every row within a room,
                    ' so names stay unique.
                    changeSet.Add(val.Name, val)
                    ' Both branches above leave currRoomId equal to roomId, so this always holds
                    ' and i grows for every row.
                    If currRoomId = roomId Then
                        i += 1
                    End If
                Next
                ' Publishes the last room, which the loop never flushes; an empty result publishes
                ' nothing.
                If changeSet.Count > 0 Then
                    PlugInManager.PublishInformation("GarlaRen.DRARALIODataCollector", "ApplixAssets_DRARALIO", currRoomId, changeSet)
                    PlugInManager.PublishInformation("Eigenschaftenfärbung", "ApplixAssets_DRARALIO", Nothing, Nothing)
                End If
                changeSet.Clear()


                ' This second pass takes assets linked directly to a room through lrg_zimmer,
                ' keeping only rows with a non-empty lrg_rz_inf_nr. Grouping uses rkv_id, not the
                ' raum_id alias.
                sql = ""
                sql &= "select applix_assets.*, qrr.rkv_id, qrr.tuersnr ,qrr.raumbuchnummer as raum_id from applix_assets " & vbNewLine
                sql &= "inner Join qrr_raum as qrr on qrr.rkv_id=applix_assets.lrg_zimmer" & vbNewLine
                sql &= "where left(qrr.rkv_id,14) in (" & floorIdsIn & ") and len(applix_assets.lrg_rz_inf_nr)>0" & vbNewLine
                sql &= "order by rkv_id, asset_category, bezeichnung desc"


                qr = m_ds.RunQuery(sql)
                LogHandler.LogDebug(GetType(ApplixAssets), "Publish ApplixAssets Mode2 (lrg_zimmer), Records: " & qr.Rows.Count)

                ' currRoomId is not reset, but isInit makes the first row take over its room
                ' anyway. A room present in both passes is published twice, each time starting at
                ' APXLDesc0.
                isInit = True
                i = 0
                changeSet = New Dictionary(Of String, PropertyValue)
                For Each row As DataRow In qr.Rows
                    Dim roomId As String = row("rkv_id")
                    If currRoomId <> roomId Then
                        If Not isInit Then
                            PlugInManager.PublishInformation("GarlaRen.DRARALIODataCollector", "ApplixAssets_DRARALIO", currRoomId, changeSet)
                            PlugInManager.PublishInformation("Eigenschaftenfärbung", "ApplixAssets_DRARALIO", Nothing, Nothing)

                            i = 0
                            currRoomId = roomId
                            changeSet = New Dictionary(Of String, PropertyValue)
                        ElseIf isInit Then
                            currRoomId = roomId
                        End If
                    End If
                    isInit = False

                    ' The third argument is always "Inventar" here, unlike the first pass, which
                    ' uses the row's Ident.
                    Dim val As New PropertyValue("APXLDesc" & i.ToString, row("bezeichnung").ToString.Trim & " (" & row("lrg_rz_inf_nr").ToString.Trim & ")", "Inventar", categoryName, "", GetType(String).FullName)
                    changeSet.Add(val.Name, val)
                    If currRoomId = roomId Then
                        i += 1
                    End If
                Next
                If changeSet.Count > 0 Then
                    PlugInManager.PublishInformation("GarlaRen.DRARALIODataCollector", "ApplixAssets_DRARALIO", currRoomId, changeSet)
                    PlugInManager.PublishInformation("Eigenschaftenfärbung", "ApplixAssets_DRARALIO", Nothing, Nothing)
                End If
            End If

        Catch ex1 As System.Threading.ThreadAbortException
        Catch ex As Exception
            LogHandler.LogError(GetType(ApplixAssets), "Fehler beim publizieren der ApplixAssets Daten.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' TORRETEC: T_Inv_Quadriga
    ''' </summary>
    Private Sub PublishInfo_TORRETEC(ByVal categoryName As String)
        Try
            Dim floorIdsIn = ISH.BLL.Common.ObjectKeyProvider.GetFloorIds_FromROOMs_SQLIn
            Dim floorIds() As String = ISH.BLL.Common.ObjectKeyProvider.GetFloorIds_FromROOMs_Arr

            Dim rightPolicy As ISecurityPolicy = ISH.PlugInLib.PlugInManager.Instance.SecurityProvider.GetInheritedSecPolicyProjectDependend(ApplixAssets.ProvidedName, floorIds)
            ' Same rights and empty-floor guard as the DRARALIO publisher.
            If rightPolicy.AllowRead AndAlso floorIdsIn <> String.Empty Then

                Dim sql As String = ""
                sql &= "select * from T_Inv_Quadriga as appl " & vbNewLine
                sql &= "inner join qrr_raum as qrr on appl.raum=qrr.rkv_id" & vbNewLine
                sql &= "where left(qrr.rkv_id,14) in (" & floorIdsIn & ")"
                sql &= "order by qrr.rkv_id, appl.Komponentengruppe, appl.bezeichnung_1 desc"

                Dim qr = m_ds.RunQuery(sql)

                Dim i As Integer = 0
                Dim currRoomId As String = ""

                Dim changeSet As New Dictionary(Of String, PropertyValue)
                Dim allTexts As String = ""
                ' Seeding currRoomId from the first row removes the need for an isInit flag, since
                ' the first row never counts as a room change.
                If qr.Rows.Count > 0 Then
                    currRoomId = qr.Rows(0)("rkv_id")
                End If
                For Each row As DataRow In qr.Rows
                    Dim roomId As String = row("rkv_id")
                    If currRoomId <> roomId Then
                        ' Before a room's set is published, a summary entry APXQComplete with all
                        ' of that room's lines is added. It is created after the per-row entries,
                        ' so its name never collides with them.
                        Dim val As New PropertyValue("APXQComplete", allTexts, "EDV Inventar", categoryName, "", GetType(String).FullName)
                        changeSet.Add(val.Name, val)


                        PlugInManager.PublishInformation("GarlaRen.DRARALIODataCollector", "ApplixAssets_QUAD", currRoomId, changeSet)
                        PlugInManager.PublishInformation("Eigenschaftenfärbung", "ApplixAssets_QUAD", Nothing, Nothing)

                        i = 0
                        currRoomId = roomId
                        changeSet = New Dictionary(Of String, PropertyValue)
                        allTexts = ""

                    End If


                    ' The third argument is the trimmed Komponentengruppe, so the grouping value
                    ' differs from row to row, while categoryName stays the same for all rows.
                    Dim val2 As New PropertyValue("APXQDesc" & i.ToString, row("bezeichnung_1").ToString, row("Komponentengruppe").ToString.Trim, categoryName, "", GetType(String).FullName)
                    changeSet.Add(val2.Name, val2)
                    Dim serNum As String = ""
                    ' A database null also gives an empty string through ToString, so rows without
                    ' a serial get no suffix. Example: "Monitor" with serial "X1" adds the line
                    ' "Monitor (X1)".
                    If row("Seriennummer").ToString <> String.Empty Then
                        serNum = " (" & row("Seriennummer").ToString & ")"
                    End If

                    allTexts &= row("bezeichnung_1").ToString & serNum & vbNewLine

                    If currRoomId = roomId Then
                        i += 1
                    End If
                Next

                ' Flushes the last room together with its summary; when the query returned no
                ' rows, nothing is sent.
                If changeSet.Count > 0 Then
                    Dim val As New PropertyValue("APXQComplete", allTexts, "EDV Inventar", categoryName, "", GetType(String).FullName)
                    changeSet.Add(val.Name, val)

                    PlugInManager.PublishInformation("GarlaRen.DRARALIODataCollector", "ApplixAssets_QUAD", currRoomId, changeSet)
                    PlugInManager.PublishInformation("Eigenschaftenfärbung", "ApplixAssets_QUAD", Nothing, Nothing)
                End If


            End If

        Catch ex1 As System.Threading.ThreadAbortException
        Catch ex As Exception
            LogHandler.LogError(GetType(ApplixAssets), "Fehler beim publizieren der ApplixAssets Daten.", ex)
        End Try
    End Sub


    Public Sub UpgradeElementProperties(ByVal BaseElement As ISHGBase, ByVal Values As ISHTypeDescriptor) Implements PlugInLib.IPlugIn.UpgradeElementProperties

    End Sub


#End Region

#Region "Private methods"

#End Region

End Class
