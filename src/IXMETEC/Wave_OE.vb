' A plugin that, when a configuration flag is on, publishes cost-center and department details for
' each room to the data-collector plugin whenever the XML document changes or the sender "KOSTMan"
' reports changed collected data. Both triggers run PublishInfo, which withdraws the previous
' run's rooms, queries assignments for the current floors, and publishes six text properties per
' room. m_PublishedRoomRkvIds links consecutive runs: it holds exactly the keys to withdraw next
' time. Every publish goes through the PlugInManager property, so it must be assigned before
' either trigger fires. Most other IPlugIn members are empty.
Imports ISH
Imports ISH.PlugInLib
Imports ISH.XMLStructure
Imports WeifenLuo.WinFormsUI.Docking
Imports System.Windows.Forms
Imports ISH.ISH2DEngine.ISHDocuments
Imports ISH.ISH2DEngine
Imports ISH.ISH2DEngine.ISHGraphObjects
Imports ISH.ISHCollections
Imports ISH.XMLStructure.XMLDocument
Imports ISH.BLL

Namespace IXMETEC
Public Class Wave_OE
    Implements IPlugIn

    ''' <summary>
    ''' Set only in the constructor; PublishInfo runs its SQL through this data source.
    ''' </summary>
    Private m_ds As ISHDataSource

    ''' <summary>
    ''' Used as the sender name on every publish and as the key for the security-policy lookup.
    ''' </summary>
    Friend Const ProvidedName As String = "WaveOE"

    Public Sub New(ds As ISHDataSource)
        MyBase.New()
        m_ds = ds
    End Sub

    Public Event PlugInClosed As ISH.PlugInLib.PlugInClosedHandler Implements ISH.PlugInLib.IPlugIn.PlugInClosed
    Public Event PlugInError As ISH.PlugInLib.PlugInErrorHandler Implements ISH.PlugInLib.IPlugIn.PlugInError

    Dim m_Pthread As Threading.Thread
    Dim m_PluginManager As PlugInManager

    ''' <summary>
    ''' The Get has no body, so it returns Nothing, and the Set discards its value; the same holds
    ''' for the next two properties.
    ''' </summary>
    Public Property ContainerForm As System.Windows.Forms.Form Implements ISH.PlugInLib.IPlugIn.ContainerForm
        Get
        End Get
        Set(value As System.Windows.Forms.Form)
        End Set
    End Property

    Public Property ContainerFormMenu As System.Windows.Forms.MenuStrip Implements ISH.PlugInLib.IPlugIn.ContainerFormMenu
        Get
        End Get
        Set(value As System.Windows.Forms.MenuStrip)
        End Set
    End Property

    Public Property DockingForm As WeifenLuo.WinFormsUI.Docking.IDockContent Implements ISH.PlugInLib.IPlugIn.DockingForm
        Get
        End Get
        Set(value As WeifenLuo.WinFormsUI.Docking.IDockContent)
        End Set
    End Property

    Public Sub GraphDocChanged(GraphDoc As ISH.ISH2DEngine.ISHDocuments.ISHGDocument) Implements ISH.PlugInLib.IPlugIn.GraphDocChanged

    End Sub

    Public Sub InitializeContainerForm() Implements ISH.PlugInLib.IPlugIn.InitializeContainerForm
    End Sub

    ''' <summary>
    ''' With no Return statement this always yields False.
    ''' </summary>
    Public Function InitializePlugIn(GraphDoc As ISH.ISH2DEngine.ISHDocuments.ISHGDocument, CurrXMLDoc As ISH.XMLStructure.XMLDocument.XMLDoc) As Boolean Implements ISH.PlugInLib.IPlugIn.InitializePlugIn

    End Function

    ''' <summary>
    ''' Always returns Nothing.
    ''' </summary>
    Public Function QueryInformation(Key As String, Queried As String, sender As String) As Object Implements ISH.PlugInLib.IPlugIn.QueryInformation

    End Function

    Public Sub SelectedGraphElementsChanged(Elements As ISHHashArrayList) Implements ISH.PlugInLib.IPlugIn.SelectedGraphElementsChanged

    End Sub

    ''' <summary>
    ''' Returns True without withdrawing the rooms already published.
    ''' </summary>
    Public Function ShutDownPlugIn() As Boolean Implements ISH.PlugInLib.IPlugIn.ShutDownPlugIn

        Return True
    End Function

    Public Sub UpgradeTypeDescriptorBeforSelect(SelectedObject As ISHTypeDescriptor) Implements ISH.PlugInLib.IPlugIn.UpgradeTypeDescriptorBeforSelect

    End Sub

    ''' <summary>
    ''' PublishInfo calls through this property; if it is still Nothing, the first publish throws
    ''' and the Catch in PublishInfo logs it.
    ''' </summary>
    Public Property PlugInManager As PlugInManager Implements IPlugIn.PlugInManager
        Set(value As PlugInManager)
            m_PluginManager = value
        End Set
        Get
            Return m_PluginManager
        End Get
    End Property

    Public Sub XMLDocChanged(CurrXMLDoc As XMLDoc) Implements IPlugIn.XMLDocChanged
        ' The flag defaults to False when it is not set, so publishing stays off unless it is
        ' configured.
        If PropertyService.Get(Of Boolean)("RKVView.GenericExtensions.PublishWaveOE", False) Then
            PublishInfo()
        End If
    End Sub

    ''' <summary>
    ''' List that contains Ids of rooms whos information elements were successfully published(send) by current plugin
    ''' </summary>
    ''' <remarks></remarks>
    Private m_PublishedRoomRkvIds As New List(Of String)

    Public Sub PublishInformation(Receiver As String, Sender As String, Key As String, Data As Object) Implements IPlugIn.PublishInformation
    End Sub

    ''' <summary>
    ''' Collected Data for given Identifier was changed
    ''' </summary>
    ''' <param name="sender">identifier</param>
    ''' <remarks>This could be a sender's name or other identifier</remarks>
    Public Sub CollectedDataChanged(sender As Object) Implements ISH.PlugInLib.IPlugIn.CollectedDataChanged
        ' Only this sender triggers a refresh, and only while the same flag is on.
        If sender = "KOSTMan" AndAlso PropertyService.Get(Of Boolean)("RKVView.GenericExtensions.PublishWaveOE", False) Then
            PublishInfo()
        End If
    End Sub

    ''' <summary>
    ''' Withdraws the previous results, queries cost-center and department assignments for the rooms
    ''' on the shown floors, and publishes six text properties per room to
    ''' "GarlaRen.LROOEDataCollector".
    ''' </summary>
    Private Sub PublishInfo()
        Try
            'Clear publsihed rooms informations for previously published LROOEDataCollector
            If m_PublishedRoomRkvIds.Count > 0 Then
                ' Publishing Nothing as the data for a room key withdraws the properties sent for
                ' it earlier.
                For Each roomId In m_PublishedRoomRkvIds
                    PlugInManager.PublishInformation("GarlaRen.LROOEDataCollector", ProvidedName, roomId, Nothing)
                Next
                ' After this the list holds only rooms from the current run, even if the query
                ' below fails or is not allowed.
                m_PublishedRoomRkvIds.Clear()
            End If

            'Get all publised Rooms and get information
            'RKV_ID zzzzzz-aaa-bbb sollte als roomId übergeben werden. zzzzzz -> RKV_ID, aaa ist LosNr, bbb ist Unternummer des Raumes,
            'damit eindeutig jeden Raum identifiziert werden kann.
            Dim floorIdsSQLIn As String = ISH.BLL.Common.ObjectKeyProvider.GetFloorIds_FromROOMs_SQLIn
            Dim floorIdsArr As String() = ISH.BLL.Common.ObjectKeyProvider.GetFloorIds_FromROOMs_Arr()
            ' The empty check keeps "in ()" out of the SQL. If read access is denied, no rooms are
            ' published, but the withdrawal above and the notifications below still happen.
            If floorIdsSQLIn <> String.Empty AndAlso ISH.PlugInLib.PlugInManager.Instance.SecurityProvider.GetInheritedSecPolicyProjectDependend(ProvidedName, floorIdsArr).AllowRead Then

                ' The first 14 characters of rkv_id are matched against the floor list. The inner
                ' join on MAP_OE_KST drops cost rows with no mapping, while the left joins keep
                ' rows with no Wave cost center or department; those columns then read as empty
                ' strings through ToString.
                Dim SQL As String = String.Format("select " & vbNewLine _
& "belkst.*,-- kst.NAME as OE," & vbNewLine _
& "wavekst.KSt_Nr,wavekst.KSt_Name," & vbNewLine _
& "waveabt.Abt_Name,waveabt.Abt_NameKurz,wavekst.m" & vbNewLine _
& "from T_FM_BELEGKOSTEN belkst" & vbNewLine _
& "inner join T_FM_VERSION v on belkst.VERS_ID = v.ID and v.Bestand <> 0" & vbNewLine _
& "inner join T_KOSTEN kst on belkst.KOSTEN_ID = kst.ID" & vbNewLine _
& "inner join WAVE.MAP_OE_KST mapkst on belkst.KOSTEN_ID = mapkst.KOSTEN_ID" & vbNewLine _
& "--left join WAVE.RKV_OE oe on mapkst.OE_ID = oe.OE_ID" & vbNewLine _
& "left join WAVE.RKV_KST wavekst on mapkst.KOSTEN_ID_WAVE=wavekst.KSt_ID" & vbNewLine _
& "left join WAVE.RKV_Abteilungen waveabt on wavekst.Abt_ID = waveabt.Abt_ID" & vbNewLine _
& "--where left(belkst.rkv_id,14) in ('000117-001-100')" & vbNewLine _
& "where left(belkst.rkv_id,14) in ({0})" & vbNewLine _
& "order by kst.NAME,wavekst.Kst_Name,waveabt.Abt_Name" & vbNewLine, floorIdsSQLIn)

                Dim dt As DataTable = m_ds.RunQuery(SQL)
                Dim kstCategory As String = "IXMETEC Kostenstellen"
                Dim abtCategory As String = "IXMETEC Abteilungen"

                ' Each distinct full rkv_id becomes one published room key; a group always has at
                ' least one row.
                For Each rkvOEGroup In From dr As DataRow In dt.Rows() Group By rkv_id = dr("rkv_id").ToString() Into RowsOE = Group
                    Dim roomKstName As String = ""
                    Dim kstNames As String = ""
                    Dim kstNamesWProz As String = ""
                    Dim roomAbtName As String = ""
                    Dim abtNames As String = ""
                    Dim abtNamesWProz As String = ""
                    If rkvOEGroup.RowsOE.Count() > 1 Then
                        'Multiple OE for this Room from Belegung Raumtypen
                        If True Then 'Kostenstelle
                            ' Rows with the same name and number are merged and their PROZENT
                            ' values summed. In this branch PROZENT must convert to Double; a null
                            ' value throws, and the Catch stops the remaining rooms.
                            Dim kstSums = From drOE As DataRow In rkvOEGroup.RowsOE Group By kstName = drOE("Kst_Name").ToString(), kstNr = drOE("Kst_Nr").ToString() Into kstGroup = Group Select kstName, kstNr, SumProzent = kstGroup.Sum(Function(drOE As DataRow) CDbl(drOE("PROZENT")))
                            ' The placeholder remains when several distinct cost centers exist.
                            ' Example: two rows both for "A"/"10" at 40 and 60 collapse to one
                            ' group, so roomKstName becomes "A" (without the number, unlike the
                            ' single-row branch), kstNames "A (10)" and kstNamesWProz "A (10)
                            ' (100%)".
                            roomKstName = "**MB**"
                            For Each kst In kstSums
                                ' Count() re-runs the grouping query on every iteration.
                                If kstSums.Count() = 1 Then
                                    roomKstName = kst.kstName
                                End If
                                kstNames = kstNames & kst.kstName & " (" & kst.kstNr & "),"
                                kstNamesWProz = kstNamesWProz & kst.kstName & " (" & kst.kstNr & ") (" & kst.SumProzent.ToString() & "%),"
                            Next
                            ' Removes the comma left after the last entry.
                            kstNames = kstNames.TrimEnd(",")
                            kstNamesWProz = kstNamesWProz.TrimEnd(",")
                        End If

                        If True Then 'Abteilung
                            ' Same scheme for departments; the short name is added in parentheses
                            ' only when it is not empty.
                            Dim abtSums = From drOE As DataRow In rkvOEGroup.RowsOE Group By abtName = drOE("Abt_Name").ToString(), abtNameKurz = drOE("Abt_NameKurz").ToString() Into abtGroup = Group Select abtName, abtNameKurz, SumProzent = abtGroup.Sum(Function(drOE As DataRow) CDbl(drOE("PROZENT")))
                            roomAbtName = "**MB**"
                            For Each abt In abtSums
                                If abtSums.Count() = 1 Then
                                    roomAbtName = abt.abtName
                                End If
                                abtNames = abtNames & abt.abtName & If(abt.abtNameKurz <> String.Empty, " (" & abt.abtNameKurz & ")", "") & ","
                                abtNamesWProz = abtNamesWProz & abt.abtName & If(abt.abtNameKurz <> String.Empty, " (" & abt.abtNameKurz & ")", "") & " (" & abt.SumProzent.ToString() & "%),"
                            Next
                            abtNames = abtNames.TrimEnd(",")
                            abtNamesWProz = abtNamesWProz.TrimEnd(",")
                        End If
                    Else
                        'Only one OE for this Room from Belegung Raumtypen
                        Dim drOE = rkvOEGroup.RowsOE(0)

                        roomKstName = drOE("Kst_Name").ToString() & " (" & drOE("Kst_Nr").ToString() & ")"
                        kstNames = drOE("Kst_Name").ToString() & " (" & drOE("Kst_Nr").ToString() & ")"
                        kstNamesWProz = drOE("Kst_Name").ToString() & " (" & drOE("Kst_Nr").ToString() & ") (" & drOE("PROZENT").ToString() & "%)"

                        roomAbtName = drOE("Abt_Name").ToString() & If(drOE("Abt_NameKurz").ToString() <> String.Empty, " (" & drOE("Abt_NameKurz").ToString() & ")", "")
                        abtNames = roomAbtName
                        abtNamesWProz = roomAbtName & " (" & drOE("PROZENT").ToString() & "%)"
                    End If

                    ' Keys are the property names, so the six entries below must have distinct
                    ' names.
                    Dim props As New Dictionary(Of String, ISH.PropertyValue)
                    Dim roomInfoProp As ISH.PropertyValue

                    ' The three cost-center properties share kstCategory; the three department
                    ' properties below share abtCategory.
                    roomInfoProp = New ISH.PropertyValue("Wave_KST", roomKstName, "Kostenstelle", kstCategory, "", GetType(String).FullName)
                    props.Add(roomInfoProp.Name, roomInfoProp)
                    roomInfoProp = New ISH.PropertyValue("Wave_KSTs", kstNames, "Kostenstellen", kstCategory, "", GetType(String).FullName)
                    props.Add(roomInfoProp.Name, roomInfoProp)
                    roomInfoProp = New ISH.PropertyValue("Wave_KSTsProz", kstNamesWProz, "Kostenstellen (%)", kstCategory, "", GetType(String).FullName)
                    props.Add(roomInfoProp.Name, roomInfoProp)

                    roomInfoProp = New ISH.PropertyValue("Wave_ABT", roomAbtName, "Abteilung", abtCategory, "", GetType(String).FullName)
                    props.Add(roomInfoProp.Name, roomInfoProp)
                    roomInfoProp = New ISH.PropertyValue("Wave_ABTs", abtNames, "Abteilungen", abtCategory, "", GetType(String).FullName)
                    props.Add(roomInfoProp.Name, roomInfoProp)
                    roomInfoProp = New ISH.PropertyValue("Wave_ABTsProz", abtNamesWProz, "Abteilungen (%)", abtCategory, "", GetType(String).FullName)
                    props.Add(roomInfoProp.Name, roomInfoProp)

                    ' Recorded before publishing so the next run withdraws this room, even if this
                    ' publish call fails.
                    m_PublishedRoomRkvIds.Add(rkvOEGroup.rkv_id)
                    PlugInManager.PublishInformation("GarlaRen.LROOEDataCollector", ProvidedName, rkvOEGroup.rkv_id, props)
                Next
            End If

            'Notify changing Load handlers on publishing of new properties
            PlugInManager.PublishInformation("Eigenschaftenfärbung", ProvidedName, Nothing, Nothing)
            ' The key Nothing is a general notice that the coloring and labeling plugins
            ' should reload the newly published and withdrawn properties, also when nothing new
            ' was published.
            PlugInManager.PublishInformation("Beschriften", ProvidedName, Nothing, Nothing)
        Catch ex As Exception
            ' The exception is logged and not rethrown. m_PublishedRoomRkvIds keeps the rooms
            ' published before the failure, so the next run still withdraws them.
            LogHandler.LogError(GetType(Wave_OE), "Error while pulishing values.", ex)
        End Try
    End Sub

    Public Sub UpgradeElementProperties(BaseElement As ISHGBase, Values As ISHTypeDescriptor) Implements ISH.PlugInLib.IPlugIn.UpgradeElementProperties

    End Sub

End Class
End Namespace
