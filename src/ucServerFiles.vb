' Lists, as a plugin control, the documents linked to the open plan or to selected drawing
' elements, and lets the user add, edit, preview, open and delete those links. A selection change
' fills cmbRange with a plan entry, an all-elements entry and one entry per element key. Choosing
' an entry runs QueryDocForPlan, QueryDocForItem or QueryDocForItems, whose rows FillListView puts
' into lstItems with each DataRow in the item's Tag. ListContentChanged turns the selected row
' into property-grid entries, and prgItem_PropertyValueChanged writes edits back to that row and
' then to ixDoc, T_DOC_EXT and the reminder appointments, while the security policy and user ID
' loaded in the constructor decide which rows may be edited or deleted.
Imports ISH
Imports ISH.PlugInLib
Imports ISH.PlugInLib.Infrastructure
Imports ISH.XMLStructure
Imports ISH.ISHCollections
Imports ISH.BLL
Imports ISH.BLL.Documents
Imports ISH.BLL.Common
Imports ISH.XMLStructure.XMLDocument
Imports ISH.UIEditors
Imports ISH.PropertyGridEx
Imports DocServerLib
Imports ISH.ISH2DEngine.ISHGraphObjects
Imports System.Data.Common
Imports System.IO
Imports ISH.UserDirectory

''' <summary>
''' Implements IPlugIn, but most interface members are empty or return Nothing; the work happens in
''' the constructor, the selection and plan-change callbacks and the control event handlers.
''' </summary>
Public Class ucServerFiles
    Implements IPlugIn

    ''' <summary>
    ''' Data source for every query; when it is Nothing the Gewerk load is skipped and
    ''' SelectedGraphElementsChanged and QueryDocForPlan return without doing anything.
    ''' </summary>
    Private m_ds As ISHDataSource
    Private m_PlugInManager As PlugInManager

    ''' <summary>
    ''' Maps GEWERK_ID to GEWERK_UNTERGRUPPE from T_GEWERK, filled once by FillGewerkList;
    ''' ValFromBase reads it for entry texts and yields an empty text for an ID the map lacks.
    ''' </summary>
    Private m_Gewerke As New Dictionary(Of Integer, String)

    ''' <summary>
    ''' Last selection passed to SelectedGraphElementsChanged, kept so the all-elements entry can be
    ''' queried later.
    ''' </summary>
    Dim m_SelectedElements As ISHHashArrayList
    ''' <summary>
    ''' Combo keys of the two fixed entries; every other entry's key is built by IdFromBase.
    ''' </summary>
    Private Const keyCurrentPlan As String = "_A"
    Private Const keyAllElements As String = "_C"

    ''' <summary>
    ''' Name under which the security policy is looked up and which is passed to
    ''' FMDocuments.CreateCategory.
    ''' </summary>
    Private Const ProvidedName As String = "Dokumentenserver"
    ''' <summary>
    ''' Loaded once in the constructor; AllowWrite and GroupLevel gate adding, editing and deleting.
    ''' </summary>
    Private m_Secpolicy As Secure.Interface.ISecurityPolicy

    ''' <summary>
    ''' Field initializers read these settings once per instance; AddLink needs m_DestPath or an
    ''' explicit destination plus m_DocServerPath to be non-empty, and hands m_Timeout and the
    ''' verify path to the wait dialog.
    ''' </summary>
    Private m_DestPath As String = PropertyService.Get(Configs.RKVView_ServerLinks_DestPath, "")
    Private m_DocServerPath As String = PropertyService.Get(Configs.RKVView_Documents_DocServerPath, "")
    Private m_DocServerVerifyPath As String = PropertyService.Get(Configs.RKVView_Documents_DocServerVerifyPath, "")
    Private m_Timeout As Integer = PropertyService.Get(Configs.RKVView_Documents_Timeout, 1)
    ''' <summary>
    ''' Stays 0 when no user is logged in; compared with each row's UID to decide ownership and
    ''' written as UId on new ixDoc rows.
    ''' </summary>
    Private m_UID As Integer = 0
    Private Const DocCatId As Integer = 1950 'ProvidedName "Dokumentenserver"
    ''' <summary>
    ''' Category and word pair passed to the create calls in the constructor and used as the filter
    ''' when collecting rkv_ids for the all-elements query.
    ''' </summary>
    Private Const DocWID As Integer = 10
    ''' <summary>
    ''' Set by XMLDocChanged to the first six characters of the first floor ID and used as the
    ''' rkv_id prefix in QueryDocForItems(Elements).
    ''' </summary>
    Private m_LIEGID As String = ""

    Friend ReadOnly Property Secpolicy() As Secure.Interface.ISecurityPolicy
        Get
            Return m_Secpolicy
        End Get
    End Property

    ''' <summary>
    ''' Builds the control, loads the security policy for ProvidedName and the current user's ID,
    ''' fills the Gewerk map and calls FMDocuments with category DocCatId and word DocWID.
    ''' </summary>
    Public Sub New(ByVal ds As ISHDataSource, ByVal PlugInManager As PlugInManager)


        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        m_ds = ds
        m_PlugInManager = PlugInManager

        ' Berechtigung aus zugeordneter Benutzergruppe laden
        m_Secpolicy = PlugInManager.Instance.SecurityProvider.GetInheritedSecPolicy(ProvidedName)
        If PlugInManager.Instance.SecurityProvider.CurrentUser IsNot Nothing Then
            m_UID = PlugInManager.Instance.SecurityProvider.CurrentUser.ID
        End If

        FillGewerkList()
        FMDocuments.CreateCategory(m_ds, DocCatId, "DocDateiverknuepfung", "DocDateiverknuepfung", ProvidedName)
        FMDocuments.CreateWord(m_ds, DocCatId, DocWID, "Dateiverknuepfung")
        ' cmdDelete is wired here instead of through Handles, so adding a Handles clause as well
        ' would run the delete twice per click.
        AddHandler cmdDelete.Click, AddressOf cmdDelete_Click
    End Sub

    ''' <summary>
    ''' Seeds the combo from whatever is selected in the current graph document at load time, or
    ''' from an empty list so that only the plan entry appears.
    ''' </summary>
    Private Sub ucServerFiles_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If XMLDoc.CurrentXMLDoc IsNot Nothing AndAlso XMLDoc.CurrentXMLDoc.GraphDoc IsNot Nothing Then
            SelectedGraphElementsChanged(XMLDoc.CurrentXMLDoc.GraphDoc.SelectedObjects)
        Else
            SelectedGraphElementsChanged(New ISHHashArrayList)
        End If
    End Sub

    ''' <summary>
    ''' Exceptions are swallowed, so a failed query leaves the map empty; a repeated GEWERK_ID makes
    ''' Dictionary.Add throw and stops the fill at that row, keeping the earlier entries.
    ''' </summary>
    Private Sub FillGewerkList()
        Try
            Dim dt As DataTable
            If m_ds IsNot Nothing Then
                dt = m_ds.RunQuery("SELECT * FROM T_GEWERK")
                For Each row As DataRow In dt.Rows
                    m_Gewerke.Add(row("GEWERK_ID"), row("GEWERK_UNTERGRUPPE"))
                Next
            End If
        Catch ex As Exception

        End Try
    End Sub

    Public Sub OnStartup()

    End Sub

    Public Sub OnSelectedElementChanged()

    End Sub

    Public Sub CollectedDataChanged(ByVal sender As Object) Implements ISH.PlugInLib.IPlugIn.CollectedDataChanged

    End Sub

    ''' <summary>
    ''' The container, menu, docking form and PlugInManager properties return Nothing and drop
    ''' assigned values; the control works with its own m_PlugInManager and PlugInManager.Instance
    ''' instead.
    ''' </summary>
    Public Property ContainerForm() As System.Windows.Forms.Form Implements ISH.PlugInLib.INormalPlugIn.ContainerForm
        Get
            Return Nothing
        End Get
        Set(ByVal value As System.Windows.Forms.Form)
        End Set
    End Property

    Public Property ContainerFormMenu() As System.Windows.Forms.MenuStrip Implements ISH.PlugInLib.INormalPlugIn.ContainerFormMenu
        Get
            Return Nothing
        End Get
        Set(ByVal value As System.Windows.Forms.MenuStrip)
        End Set
    End Property

    Public Property DockingForm() As WeifenLuo.WinFormsUI.Docking.IDockContent Implements ISH.PlugInLib.INormalPlugIn.DockingForm
        Get
            Return Nothing
        End Get
        Set(ByVal value As WeifenLuo.WinFormsUI.Docking.IDockContent)
        End Set
    End Property


    Public Sub GraphDocChanged(ByVal GraphDoc As ISH.ISH2DEngine.ISHDocuments.ISHGDocument) Implements ISH.PlugInLib.INormalPlugIn.GraphDocChanged

    End Sub

    Public Sub InitializeContainerForm() Implements ISH.PlugInLib.INormalPlugIn.InitializeContainerForm

    End Sub

    Public Function InitializePlugIn(ByVal GraphDoc As ISH.ISH2DEngine.ISHDocuments.ISHGDocument, ByVal CurrXMLDoc As ISH.XMLStructure.XMLDocument.XMLDoc) As Boolean Implements ISH.PlugInLib.INormalPlugIn.InitializePlugIn

    End Function

    Public Event PlugInClosed As ISH.PlugInLib.PlugInClosedHandler Implements ISH.PlugInLib.IPlugIn.PlugInClosed

    Public Event PlugInError As ISH.PlugInLib.PlugInErrorHandler Implements ISH.PlugInLib.IPlugIn.PlugInError

    Public Property PlugInManager As ISH.PlugInLib.PlugInManager Implements ISH.PlugInLib.IPlugIn.PlugInManager
        Get
            Return Nothing
        End Get
        Set(value As ISH.PlugInLib.PlugInManager)

        End Set
    End Property

    Public Sub PublishInformation(ByVal Receiver As String, ByVal Sender As String, ByVal Key As String, ByVal Data As Object) Implements ISH.PlugInLib.IPlugIn.PublishInformation
    End Sub

    Public Function QueryInformation(ByVal Key As String, ByVal Queried As String, ByVal sender As String) As Object Implements ISH.PlugInLib.IPlugIn.QueryInformation
        Return Nothing
    End Function

    Public Function ShutDownPlugIn() As Boolean Implements ISH.PlugInLib.IPlugIn.ShutDownPlugIn
        Return True
    End Function

    ''' <summary>
    ''' Rebuilds the range combo for a new selection: the plan entry first, then, if anything is
    ''' selected, the all-elements entry and one entry per distinct non-empty IdFromBase key with
    ''' ValFromBase as its text. Binding the new DataSource raises SelectedValueChanged, which
    ''' reloads the list for the first entry; selecting the first element key afterwards reloads it
    ''' again for that element.
    ''' </summary>
    Public Sub SelectedGraphElementsChanged(ByVal Elements As ISH.ISHCollections.ISHHashArrayList) Implements ISH.PlugInLib.IPlugIn.SelectedGraphElementsChanged
        If m_ds Is Nothing Then
            Exit Sub
        End If

        Dim myDic As New Dictionary(Of String, String)
        Dim strFirsItem As String = String.Empty

        m_SelectedElements = Elements
        ' With nothing selected only the plan entry is offered, so no element query can be chosen.
        If Elements.Count = 0 Then
            myDic.Add(keyCurrentPlan, My.Resources.Resources.strCurrentPlan)
        Else
            myDic.Add(keyCurrentPlan, My.Resources.Resources.strCurrentPlan)
            myDic.Add(keyAllElements, My.Resources.Resources.strAllElements)

            For Each baseElement As ISHGBase In Elements

                Dim strID As String = IdFromBase(baseElement)
                Dim strVal As String = ValFromBase(baseElement)

                ' Elements that map to an empty key or to one already present add no entry; with
                ' two elements both giving 'A1_3' only the first is listed.
                If strID <> String.Empty AndAlso Not myDic.ContainsKey(strID) Then
                    If strFirsItem = String.Empty Then
                        strFirsItem = strID
                    End If

                    myDic.Add(strID, strVal)
                End If
            Next

        End If

        cmbRange.DisplayMember = "Value"
        cmbRange.ValueMember = "Key"
        ' A BindingSource over the dictionary exposes KeyValuePair items, which is why the display
        ' and value members are Value and Key.
        cmbRange.DataSource = New BindingSource(myDic, Nothing)


        ' Setting SelectedValue runs cmbRange_SelectedValueChanged; any failure here is ignored.
        Try
            If strFirsItem <> String.Empty Then
                cmbRange.SelectedValue = strFirsItem
            End If
        Catch ex As Exception
        End Try
    End Sub

    Public Sub UpgradeTypeDescriptorBeforSelect(ByVal SelectedObject As ISH.XMLStructure.ISHTypeDescriptor) Implements ISH.PlugInLib.INormalPlugIn.UpgradeTypeDescriptorBeforSelect
    End Sub

    ''' <summary>
    ''' Runs when another plan is opened: refreshes m_LIEGID from the floor IDs, then shows the
    ''' plan's documents without going through the combo. When no floor IDs come back, m_LIEGID
    ''' keeps its previous value.
    ''' </summary>
    Public Sub XMLDocChanged(ByVal CurrXMLDoc As ISH.XMLStructure.XMLDocument.XMLDoc) Implements ISH.PlugInLib.IPlugIn.XMLDocChanged
        Dim strLieg As String() = ObjectKeyProvider.GetFloorIds_FromROOMs_Arr()
        If strLieg IsNot Nothing Then
            m_LIEGID = strLieg(0).Substring(0, 6)
        End If
        QueryDocForPlan(CurrXMLDoc)
    End Sub

    ''' <summary>
    ''' Central reload: clears the list and, through ListContentChanged, the property grid, resets
    ''' the add button from AllowWrite, then queries by the selected key. Values other than the two
    ''' fixed keys are treated as element keys and looked up as RKVID. cmdAddLink_Click and
    ''' cmdDelete_Click call this directly to refresh after a change.
    ''' </summary>
    Private Sub cmbRange_SelectedValueChanged(sender As Object, e As EventArgs) Handles cmbRange.SelectedValueChanged
        lstItems.Items.Clear()
        ListContentChanged()

        cmdAddLink.Enabled = m_Secpolicy.AllowWrite


        If cmbRange.SelectedValue IsNot Nothing Then


            Select Case cmbRange.SelectedValue
                Case keyCurrentPlan
                    QueryDocForPlan(XMLDoc.CurrentXMLDoc)

                Case keyAllElements
                    QueryDocForItems(m_SelectedElements)
                    ' Adding needs a single key, so the button stays off while the combined list
                    ' is shown.
                    cmdAddLink.Enabled = False
                Case Else
                    Dim strId As String = m_LIEGID

                    If m_LIEGID <> String.Empty Then
                        strId = cmbRange.SelectedValue
                    Else
                        strId = cmbRange.SelectedValue
                    End If

                    QueryDocForItem(strId)
            End Select

        ' The preview belonged to the previous list, so it is cleared after each reload.
        imgPreview.Image = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the property grid whenever the list selection changes, including to no selection.
    ''' </summary>
    Private Sub lstItems_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstItems.SelectedIndexChanged

        ListContentChanged()
    End Sub

    ''' <summary>
    ''' Fills prgItem for exactly one selected item from the DataRow in its Tag; with zero or
    ''' several items selected the grid is emptied. Each entry's key names the row column that
    ''' prgItem_PropertyValueChanged writes the edited value back to; ID has an empty key, so it is
    ''' never written back.
    ''' </summary>
    Private Sub ListContentChanged()

        If lstItems.SelectedItems.Count = 1 Then

            Dim row As DataRow = CType(lstItems.SelectedItems.Item(0).Tag, DataRow)

            Dim strEigensch As String = "Eigenschaften"
            Dim strErweiterteEigensch As String = "Erweiterte Eigenschaften"

            ' Because And binds tighter than OrElse, the test reads: (owner and GroupLevel at
            ' least 500) or GroupLevel at most 100, and in either case AllowWrite. A non-owner at
            ' level 50 with write access may edit; an owner at level 300 may not.
            Dim ItemReadOnly As Boolean = True
            If (row("UID") = m_UID And m_Secpolicy.GroupLevel >= 500 OrElse m_Secpolicy.GroupLevel <= 100) And
                    m_Secpolicy.AllowWrite = True Then
                ' This check sets the delete button and whether the editable fields below are
                ' read-only.
                cmdDelete.Enabled = True
                ItemReadOnly = False
            Else
                cmdDelete.Enabled = False
            End If

            With prgItem
                .ShowCustomProperties = True
                .ShowCustomPropertiesSet = True
                .ItemSet.Clear()
                .ItemSet.Add()
                ' ID and Name stay read-only for everyone; the later fields follow ItemReadOnly.
                .ItemSet(0).Add("ID", row, "ID", True, strEigensch, "Dokumenten ID zur eindeutigen Identifikation.", True, "")
                .ItemSet(0).Add("Name", row, "Name", True, strEigensch, "Name der Verknüpfung.", True, "Name")
                .ItemSet(0).Add("Bezeichnung", row, "Label", ItemReadOnly, strEigensch, "Benennung der Verknüpfung.", True, "Label")
                .ItemSet(0).Add("Kurzinfo", row, "Tooltip", ItemReadOnly, strEigensch, "Kurzinfo zur Beschreibung. (Tooltip)", True, "Tooltip")

                'Kategorie+WordID als Liste befüllen
                Dim dt As DataTable = m_ds.RunQuery("SELECT Convert(nvarchar,CategoryId) as CategoryId,Category FROM T_DOC_CAT ORDER BY Category")
                ' The category choices come from T_DOC_CAT with IDs converted to nvarchar;
                ' SelectedValue holds the row's category ID and Value its name.
                Dim propCatID As New CustomProperty("Kategorie", strEigensch, "", dt, "Category", "CategoryId", ItemReadOnly, "CategoryId")
                propCatID.SelectedValue = row("CategoryId")
                propCatID.Value = row("Category")
                .ItemSet(0).Add(propCatID)

                ' Sub-category choices are limited to the words of the row's current category,
                ' which is why a category change rebuilds the grid.
                dt = m_ds.RunQuery("SELECT WID,Word FROM T_DOC_WORDTOCAT WHERE CategoryID=@catid ORDER BY WORD", {m_ds.GetNewParameter("catid", row("CategoryId"))})
                Dim propWordID As New CustomProperty("Unterkategorie", strEigensch, "", dt, "Word", "WID", ItemReadOnly, "WID")
                propWordID.SelectedValue = row("WId")
                propWordID.Value = row("Word")
                .ItemSet(0).Add(propWordID)

                ' Add returns the index of the new entry, which is used to attach a custom editor
                ' to it.
                Dim Prop As Integer = .ItemSet(0).Add("Beschreibung", row, "Bezeichnung", ItemReadOnly, strErweiterteEigensch, "Zusatzbeschreibung.", True, "Bezeichnung")
                .ItemSet(0)(Prop).CustomEditor = New LongTextEditorClass
                .ItemSet(0).Add("Aktenzeichen", row, "AZ", ItemReadOnly, strErweiterteEigensch, "Aktenzeichen für Dokumente.", True, "AZ")

                ' Date entries get their value from the row instead of a column binding; their
                ' keys start with datum_, which routes edits through the date check in
                ' prgItem_PropertyValueChanged.
                Prop = .ItemSet(0).Add("Datum Abschluß", row("Datum_Vertrag").ToString, ItemReadOnly, strErweiterteEigensch, "Abschlußdatum der Dokumente.", True, "datum_vertrag")
                .ItemSet(0)(Prop).CustomEditor = New DateTypeEditor

                Prop = .ItemSet(0).Add("Datum Beginn", row("Datum_Beginn"), ItemReadOnly, strErweiterteEigensch, "Gültig ab diesem Datum.", True, "datum_beginn")
                .ItemSet(0)(Prop).CustomEditor = New DateTypeEditor

                Prop = .ItemSet(0).Add("Datum Ende", row("Datum_Ende"), ItemReadOnly, strErweiterteEigensch, "Abgelaufen ab diesem Datum.", True, "datum_ende")
                .ItemSet(0)(Prop).CustomEditor = New DateTypeEditor

                Prop = .ItemSet(0).Add("Datum Erinnerung", row("Datum_Erinnerung"), ItemReadOnly, strErweiterteEigensch, "Erinnerungsdatum - Erinnerung wird per E-Mail gesendet.", True, "datum_erinnerung")
                .ItemSet(0)(Prop).CustomEditor = New DateTypeEditor


                .Refresh()
            End With

        Else
            prgItem.Item.Clear()
            prgItem.ItemSet.Clear()
            prgItem.Refresh()
        End If

    End Sub

    ''' <summary>
    ''' Lists the documents whose RKVID equals this one element key; single quotes are doubled so
    ''' the key can sit inside the quoted IN list. A failed query returns Nothing, which
    ''' FillListView shows as an empty list.
    ''' </summary>
    Private Sub QueryDocForItem(Id As String)


        Try
            Dim ds As DataTable = QueryDocForItems("'" & Replace(Id, "'", "''") & "'", "RKV")
            FillListView(ds)
        Catch ex As Exception
            Exit Sub
        End Try


    End Sub


    ''' <summary>
    ''' Collects the rkv_id of each T_DOC_EXT row in category DocCatId with word DocWID whose rkv_id
    ''' starts with m_LIEGID, then lists the documents for all of them in one query.
    ''' </summary>
    Private Sub QueryDocForItems(Elements As ISHHashArrayList)

        Try

            Dim strID As String = ""

            Dim strSQL As String = "select * from t_doc_ext where categoryid=" & DocCatId & " and wid=" & DocWID & vbCrLf
            strSQL &= "and rkv_id like '" & Replace(m_LIEGID, "'", "''") & "%'" & vbCrLf
            Dim dsRESULT As DataTable = m_ds.RunQuery(strSQL)
            strID = ""
            For Each row As DataRow In dsRESULT.Rows
                strID &= "'" & Replace(row("rkv_id").ToString, "'", "''") & "',"
            Next

            ' Every ID was written with a trailing comma, so the last one is dropped: 'A','B',
            ' becomes 'A','B'.
            strID = strID.TrimEnd(",")
            Dim dtList As DataTable = QueryDocForItems(strID, "RKV")
            FillListView(dtList)
        Catch ex As Exception

            Exit Sub
        End Try


    End Sub

    '''''' <summary>
    '''''' Abfragen welche Pläne und Dokumente für den aktuell geöffneten Plan hinterlegt sind
    '''''' </summary>
    Private Sub QueryDocForPlan(ByVal CurrXMLDoc As XMLDoc)
        Try
            If m_ds IsNot Nothing Then
                ' The plan's file name without extension serves as its RKVID; a plan file P1.xml
                ' is looked up as 'P1'.
                Dim filename As String = System.IO.Path.GetFileNameWithoutExtension(CurrXMLDoc.XMLPath)
                Dim ds As DataTable = QueryDocForItems("'" & Replace(filename, "'", "''") & "'", "RKV")
                FillListView(ds)
            End If
        Catch ex As Exception
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Builds an element's combo key from its RKVId, or its AcadHandle when RKVId is empty, with
    ''' the Gewerk ID in front when it is 0 and behind otherwise. RKVId 'A1' gives '0_A1' with
    ''' GewerkID 0 and 'A1_3' with GewerkID 3; with both IDs empty, or a negative GewerkID, the
    ''' element's Name is used.
    ''' </summary>
    Private Function IdFromBase(ByVal Base As ISHGBase) As String

        Dim strRet As String = String.Empty
        If Base.GewerkID = 0 AndAlso Base.RKVId <> String.Empty Then
            strRet = "0_" & Base.RKVId
        ElseIf Base.GewerkID = 0 AndAlso Base.AcadHandle <> String.Empty Then
            strRet = "0_" & Base.AcadHandle
        ElseIf Base.GewerkID > 0 AndAlso Base.RKVId <> String.Empty Then
            strRet = Base.RKVId & "_" & Base.GewerkID
        ElseIf Base.GewerkID > 0 AndAlso Base.AcadHandle <> String.Empty Then
            strRet = Base.AcadHandle & "_" & Base.GewerkID
        Else
            strRet = Base.Name
        End If


        Return strRet
    End Function

    ''' <summary>
    ''' Builds the entry text in the same order as IdFromBase, appending the Gewerk subgroup from
    ''' m_Gewerke. With GewerkID 3 mapped to 'S', RKVId 'A1' shows as 'A1 - S'; with GewerkID 3
    ''' missing from the map the text is empty, though IdFromBase still yields a key.
    ''' </summary>
    Private Function ValFromBase(ByVal Base As ISHGBase) As String

        Dim strRet As String = String.Empty
        If Base.GewerkID = 0 OrElse m_Gewerke.ContainsKey(Base.GewerkID) Then
            If Base.GewerkID = 0 AndAlso Base.RKVId <> String.Empty Then
                strRet = Base.RKVId
            ElseIf Base.GewerkID = 0 AndAlso Base.AcadHandle <> String.Empty Then
                strRet = Base.AcadHandle
            ElseIf Base.GewerkID > 0 AndAlso Base.RKVId <> String.Empty Then
                strRet = Base.RKVId & " - " & m_Gewerke.Item(Base.GewerkID)
            ElseIf Base.GewerkID > 0 AndAlso Base.AcadHandle <> String.Empty Then
                strRet = Base.AcadHandle & " - " & m_Gewerke.Item(Base.GewerkID)
            Else
                strRet = Base.Name
            End If
        End If

        Return strRet
    End Function


    ''' <summary>
    ''' IDs must already be a comma-separated list of quoted, escaped values such as 'A1','B2', and
    ''' RKV is inserted as a literal. Left joins keep documents that have no T_DOC_EXT row; their
    ''' CategoryId and related columns come back null, which FillListView groups separately. Any
    ''' error returns Nothing.
    ''' </summary>
    Private Function QueryDocForItems(ByVal IDs As String, ByVal RKV As String) As DataTable

        Try
            Dim strSQL As String = ""
            strSQL &= "SELECT ixdoc.*, t_doc_ext.CategoryId,t_doc_ext.WID,t_doc_ext.Bezeichnung," & vbCrLf
            strSQL &= "t_doc_ext.AZ,t_doc_ext.Datum_Vertrag,t_doc_ext.Datum_Beginn,t_doc_ext.Datum_Ende," & vbCrLf
            strSQL &= "t_doc_ext.Datum_Erinnerung," & vbCrLf
            strSQL &= "T_DOC_WORDTOCAT.word, T_DOC_CAT.Category, T_DOC_CAT.CatDir, T_DOC_CAT.ProvidedName,db.DocumentData" & vbCrLf
            strSQL &= "FROM ixDoc" & vbCrLf
            strSQL &= "left join t_doc_ext on ixdoc.id = t_doc_ext.docid" & vbCrLf
            strSQL &= "left join t_doc_wordtocat on t_doc_ext.categoryid = t_doc_wordtocat.categoryid and t_doc_ext.wid = t_doc_wordtocat.wid" & vbCrLf
            strSQL &= "left join t_doc_cat on t_doc_ext.categoryid = t_doc_cat.categoryid" & vbCrLf
            strSQL &= "left join t_doc_bin db on db.DocId = t_doc_ext.DocID" & vbCrLf
            strSQL &= "WHERE RKV='" & RKV & "' AND RKVID in (" & IDs & ")" & vbCrLf
            strSQL &= " ORDER BY Label"

            Return m_ds.RunQuery(strSQL)

        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Clears and refills lstItems grouped by category: rows with a CategoryId use it as group key,
    ''' rows without it fall back to their free-text Categories value, and rows with neither share
    ''' one '**ND**' group. Each item keeps its DataRow in Tag for the grid, preview, open and
    ''' delete handlers. Nothing or an empty table leaves the list empty; an error stops the fill
    ''' silently part way.
    ''' </summary>
    Private Sub FillListView(dt As DataTable)

        Try

            lstItems.Items.Clear()
            lstItems.Groups.Clear()

            If dt IsNot Nothing Then

                If dt.Rows.Count > 0 Then
                    For Each row As DataRow In dt.Rows

                        Dim Key As String
                        Dim Text As String

                        If IsDBNull(row("CategoryID")) Then
                            If row("Categories") & "" = String.Empty Then
                                Key = "**ND**"
                                Text = " keine Kategorie definiert"
                            Else
                                Text = row("Categories")
                                Key = row("Categories")
                            End If
                        Else
                            Key = row("CategoryId")
                            Text = row("Category")
                        End If

                        ' Groups are created on first use and looked up by key afterwards, so each
                        ' category forms one group.
                        If lstItems.Groups.Item(Key) Is Nothing Then lstItems.Groups.Add(Key, Text)

                        Dim strNav As String = row("Label")
                        ' The item key is the ixDoc id, its text the Label and its image index 0.
                        Dim myitem As ListViewItem = lstItems.Items.Add(row("id"), strNav, 0)
                        myitem.ToolTipText = row("ToolTip")
                        myitem.Tag = row
                        myitem.Group = lstItems.Groups.Item(Key)
                    Next
                End If

            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Copies a file through the document server and records it in ixDoc: the source is copied into
    ''' m_DocServerPath under the job's working name, the job is written there as XML, and
    ''' FDocServerTimeout is shown with m_Timeout and the job file in the verify path. Only an OK
    ''' dialog followed by a readable answer whose status is not Failed produces a row. Returns -1
    ''' when the dialog is not OK, the answer is unreadable or failed, or the paths are not
    ''' configured.
    ''' </summary>
    Private Function AddLink(ByVal SrcFileName As String, ByVal Type As String, ByVal ID As String, ByVal Category As String, ByVal Word As String, ByVal Name As String, ByVal Tooltip As String, ByVal Label As String, Optional ByVal LiegDestPath As String = "") As Integer

        Try
            If m_DestPath <> String.Empty OrElse LiegDestPath <> String.Empty Then
                If m_DocServerPath <> String.Empty Then
                    Dim DestFileName As String
                    ' An explicit LiegDestPath takes precedence over m_DestPath; only the file
                    ' name of the source is kept.
                    If LiegDestPath <> String.Empty Then
                        DestFileName = Path.Combine(LiegDestPath, Path.GetFileName(SrcFileName))
                    Else
                        DestFileName = Path.Combine(m_DestPath, Path.GetFileName(SrcFileName))
                    End If
                    Dim Job As New DocJob("Copy", "", DestFileName, Path.GetFileName(SrcFileName), True, Utilites.Info.UserName, False, True)
                    File.Copy(SrcFileName, Path.Combine(m_DocServerPath, Job.JobWorkingFileName))
                    Job.ToXML(m_DocServerPath)
                    Dim FDoc As New ISH.BLL.DRARALIO.FDocServerTimeout(m_Timeout, Path.Combine(m_DocServerVerifyPath, Job.JobFileName))
                    Dim FI As FileInfo
                    If FDoc.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then
                        FI = Nothing
                    Else
                        Dim Job2 As DocJob = DocJob.FromXML(Path.Combine(DocServer.SettingDocServerVerifyPath, Job.JobFileName))
                        If Job2 Is Nothing Then
                            MsgBox("Die Antwort des Dokumentenservers konnte nicht richtig interpretiert werden!" & vbNewLine & "Der Auftrag wurde eventuell nicht ordnungsgemäß ausgeführt.", MsgBoxStyle.Critical, "Dokument hinzufügen...")
                            FI = Nothing
                        ElseIf Job2.JobStatus = "Failed" Then
                            MsgBox("Der Auftrag am Dokumentenserver ist fehlgeschlagen!" & vbNewLine & Job2.Reason, MsgBoxStyle.Critical, "")
                            FI = Nothing
                        Else
                            ' The directory and extension stored in ixDoc are taken from the job's
                            ' destination, not from the source file.
                            FI = New FileInfo(Job.Dest)
                        End If
                    End If

                    If FI Is Nothing Then
                        Return -1
                    Else
                        Dim myPars(9) As DbParameter
                        Dim strSQL As String = "INSERT INTO ixDoc (ObjId,RKV,RKVID,Name,Label,ToolTip,Path,Ext,Type,Words,Categories,UId,ContextId) " & vbCrLf
                        strSQL &= "VALUES (126,@type,@rkvid,@name,@label,@tooltip,@path,@ext,'A',@words,@categories,@uid,0)"
                        myPars(0) = m_ds.GetNewParameter("type", Type)
                        myPars(1) = m_ds.GetNewParameter("rkvid", ID)
                        myPars(2) = m_ds.GetNewParameter("name", Path.GetFileNameWithoutExtension(SrcFileName))
                        myPars(3) = m_ds.GetNewParameter("label", Label)
                        myPars(4) = m_ds.GetNewParameter("tooltip", Tooltip)
                        myPars(5) = m_ds.GetNewParameter("path", FI.Directory.FullName)
                        myPars(6) = m_ds.GetNewParameter("ext", Path.GetExtension(FI.Name).Replace(".", ""))
                        myPars(7) = m_ds.GetNewParameter("words", Word)
                        myPars(8) = m_ds.GetNewParameter("categories", Category)
                        myPars(9) = m_ds.GetNewParameter("uid", m_UID)

                        m_ds.ExcecuteNonQuery(strSQL, myPars)
                        ' The new ID is read as the highest ixDoc ID right after the insert.
                        Return CInt(m_ds.GetValue("SELECT max(ID) FROM ixDoc"))
                    End If
                End If
            End If
            ' Reached when neither destination path is set or m_DocServerPath is empty.
            MsgBox("Serverpfad wurde leider nicht administriert! Bitte wenden Sie sich an den Systemadministrator.", MsgBoxStyle.Exclamation, "")
            Return -1
        Catch ex As Exception
            LogHandler.ShowError(GetType(ucServerFiles), "Fehler " & vbNewLine & ex.Message, ex)
        End Try
    End Function

    ''' <summary>
    ''' Writes the editable ixDoc fields of one ID; returns False when the statement throws.
    ''' </summary>
    Private Function UpdateLink(ByVal ID As Integer, ByVal Category As String, ByVal Word As String, ByVal Tooltip As String, _
                                ByVal Label As String) As Boolean

        Try
            Dim myPars(4) As DbParameter
            ' UId stays as it is, so the owner seen by the check in ListContentChanged does not
            ' change with an edit.
            Dim strSQL As String = "UPDATE ixDoc SET Label=@label,ToolTip=@tooltip,Words=@words,Categories=@categories WHERE ID=@id" & vbCrLf
            myPars(0) = m_ds.GetNewParameter("id", ID)
            myPars(1) = m_ds.GetNewParameter("label", Label)
            myPars(2) = m_ds.GetNewParameter("tooltip", Tooltip)
            myPars(3) = m_ds.GetNewParameter("words", Word)
            myPars(4) = m_ds.GetNewParameter("categories", Category)
            m_ds.ExcecuteNonQuery(strSQL, myPars)
            Return True
        Catch ex As Exception

        End Try
        Return False
    End Function

    ''' <summary>
    ''' Inserts the T_DOC_EXT row for a document; each date is stored as dd.MM.yyyy text, or an
    ''' empty string when absent, the same shape the grid accepts when a date is edited. Returns
    ''' False on any error.
    ''' </summary>
    Private Function AddExtendedLinkInfo(ByVal CatID As Integer, ByVal WID As Integer, ByVal RKVId As String, ByVal DocId As Integer,
                                         ByVal Bezeichnung As String, ByVal AZ As String, ByVal Datum_Vertrag As Date?, ByVal Datum_Beginn As Date?,
                                         ByVal Datum_Ende As Date?, ByVal Datum_Erinnerung As Date?) As Boolean
        Try
            Dim myPars(9) As DbParameter
            myPars(0) = m_ds.GetNewParameter("catid", CatID)
            myPars(1) = m_ds.GetNewParameter("wid", WID)
            myPars(2) = m_ds.GetNewParameter("rkvid", RKVId)
            myPars(3) = m_ds.GetNewParameter("docid", DocId)
            myPars(4) = m_ds.GetNewParameter("bezeichnung", Bezeichnung)
            myPars(5) = m_ds.GetNewParameter("az", AZ)

            Dim datV As String = ""
            Dim datB As String = ""
            Dim [datE] As String = ""
            Dim datR As String = ""

            If Datum_Vertrag.HasValue Then
                datV = Datum_Vertrag.Value.ToString("dd.MM.yyyy")
            End If

            If Datum_Beginn.HasValue Then
                datB = Datum_Beginn.Value.ToString("dd.MM.yyyy")
            End If

            If Datum_Ende.HasValue Then
                [datE] = Datum_Ende.Value.ToString("dd.MM.yyyy")
            End If

            If Datum_Erinnerung.HasValue Then
                datR = Datum_Erinnerung.Value.ToString("dd.MM.yyyy")
            End If

            myPars(6) = m_ds.GetNewParameter("datV", datV)
            myPars(7) = m_ds.GetNewParameter("datB", datB)
            myPars(8) = m_ds.GetNewParameter("datE", [datE])
            myPars(9) = m_ds.GetNewParameter("datR", datR)

            Dim strSQL As String = "INSERT INTO T_DOC_EXT (CategoryID,WID,RKV_ID,DocID,Bezeichnung,AZ,Datum_Vertrag,Datum_Beginn,Datum_Ende,Datum_Erinnerung)"
            strSQL &= " VALUES (@catid,@wid,@rkvid,@docid,@bezeichnung,@az,@datV,@datB,@datE,@datR)"
            m_ds.RunQuery(strSQL, myPars)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Rewrites category, word, Bezeichnung, AZ and the four dates of the T_DOC_EXT row with this
    ''' DocId; null or empty date strings are stored as empty strings. When no T_DOC_EXT row has
    ''' this DocId the update changes nothing and still returns True.
    ''' </summary>
    Public Function UpdateExtendedLinkInfo(ByVal DocId As Integer, ByVal CatID As Object, ByVal WID As Object, ByVal Bezeichnung As String, ByVal AZ As String,
                                           Datum_Vertrag As String, Datum_Beginn As String, Datum_Ende As String, Datum_Erinnerung As String) As Boolean
        Try
            Dim myPars(8) As DbParameter
            myPars(0) = m_ds.GetNewParameter("catid", CatID)
            myPars(1) = m_ds.GetNewParameter("wid", WID)
            myPars(2) = m_ds.GetNewParameter("bezeichnung", Bezeichnung)
            myPars(3) = m_ds.GetNewParameter("az", AZ)

            Dim datV As String = ""
            Dim datB As String = ""
            Dim [datE] As String = ""
            Dim datR As String = ""

            If Not String.IsNullOrEmpty(Datum_Vertrag) Then
                datV = Datum_Vertrag
            End If

            If Not String.IsNullOrEmpty(Datum_Beginn) Then
                datB = Datum_Beginn
            End If

            If Not String.IsNullOrEmpty(Datum_Ende) Then
                [datE] = Datum_Ende
            End If

            If Not String.IsNullOrEmpty(Datum_Erinnerung) Then
                datR = Datum_Erinnerung
            End If

            myPars(4) = m_ds.GetNewParameter("datV", datV)
            myPars(5) = m_ds.GetNewParameter("datB", datB)
            myPars(6) = m_ds.GetNewParameter("datE", [datE])
            myPars(7) = m_ds.GetNewParameter("datR", datR)
            myPars(8) = m_ds.GetNewParameter("docid", DocId)
            Dim strSQL As String = "UPDATE T_DOC_EXT SET CategoryID=@catid,WID=@wid,Bezeichnung=@bezeichnung,AZ=@az,Datum_Vertrag=@datV,Datum_Beginn=@datB,Datum_Ende=@datE,Datum_Erinnerung=@datR" & vbCrLf
            strSQL &= "WHERE DocId=@docid"
            m_ds.RunQuery(strSQL, myPars)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Works out the key for the new document from the combo, shows FDocAdd, and on OK stores the
    ''' document through DocumentHelper under that key with the current user's ID, then reloads the
    ''' list. The plan entry uses the plan file name, an element entry uses the selected key, and
    ''' the all-elements entry leaves the key empty.
    ''' </summary>
    Private Sub cmdAddLink_Click(sender As Object, e As EventArgs) Handles cmdAddLink.Click
        Try

            Dim currID As String = ""

            If cmbRange.SelectedValue IsNot Nothing Then

                Select Case cmbRange.SelectedValue
                    Case keyCurrentPlan

                        currID = System.IO.Path.GetFileNameWithoutExtension(XMLDoc.CurrentXMLDoc.XMLPath)
                    Case keyAllElements
                        QueryDocForItems(m_SelectedElements)
                    Case Else
                        currID = m_LIEGID

                        If m_LIEGID <> String.Empty Then
                            currID = cmbRange.SelectedValue
                        Else
                            currID = cmbRange.SelectedValue
                        End If

                        ' The list is reloaded for the key before the dialog opens.
                        QueryDocForItem(currID)
                End Select
            End If

            Dim FAdd As New FDocAdd(m_ds)
            If FAdd.ShowDialog() = Windows.Forms.DialogResult.OK Then
                Dim doc As Document

                doc = FAdd.Document
                doc.KeyType = DocumentHelper.DocumentKeyType.RKV
                doc.Key = currID

                DocumentHelper.AddDocument(doc, m_ds, PlugInLib.PlugInManager.Instance, PlugInLib.PlugInManager.Instance.SecurityProvider.CurrentUser.ID)

                ' Calls the selection handler directly so the list shows the added document.
                cmbRange_SelectedValueChanged(Me, Nothing)
            End If
        Catch ex As Exception
            LogHandler.ShowError(GetType(ucServerFiles), "Fehler beim Dokumente hinzufügen " & vbNewLine & ex.Message, ex)
        End Try

    End Sub

    ''' <summary>
    ''' Deletes the selected link after a Yes in the confirmation box: its T_DOC_EXT and ixDoc
    ''' rows, then reloads the list.
    ''' </summary>
    Private Sub cmdDelete_Click(sender As Object, e As EventArgs)
        Try
            If lstItems.SelectedItems.Count <> 1 Then Exit Sub
            Dim row As DataRow = CType(lstItems.SelectedItems.Item(0).Tag, DataRow)
            If MsgBox("Soll die Verknüpfung """ & row("Label").ToString & """ gelöscht werden?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "Verknüpfung löschen...") <> MsgBoxResult.Yes Then Exit Sub

            ' The T_DOC_EXT row, joined to ixDoc by DocID in the list query, is removed first,
            ' then the ixDoc row with the same ID.
            m_ds.ExcecuteNonQuery("DELETE FROM T_DOC_EXT WHERE DocID=@id", {m_ds.GetNewParameter("id", row("ID"))})
            m_ds.ExcecuteNonQuery("DELETE FROM ixDoc WHERE ID=@id", {m_ds.GetNewParameter("id", row("ID"))})

            cmbRange_SelectedValueChanged(Me, Nothing)
        Catch ex As Exception
            LogHandler.ShowError(GetType(ucServerFiles), "Fehler beim Löschen der Verknüpfung " & vbNewLine & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Finds a category folder below a root that the 'FMS Baum' plugin reports for an object ID: it
    ''' asks with the first six characters, then with the first ten when that answer is empty and
    ''' the ID is long enough, and appends the category's CatDir. Returns the path only if that
    ''' directory exists, else an empty string.
    ''' </summary>
    Private Function GetLiegObjRootFolder(ByVal CatId As Integer, ByVal WordID As Integer, ByVal LiegObjId As String) As String
        Dim strCatName As String = m_ds.GetValue("SELECT Category FROM T_DOC_CAT WHERE CategoryId=" & CatId)
        Dim strCatFolder As String = m_ds.GetValue("SELECT CatDir FROM T_DOC_CAT WHERE CategoryId=" & CatId)
        Dim strWordName As String = m_ds.GetValue("SELECT Word FROM T_DOC_WORDTOCAT WHERE CategoryId=" & CatId & " AND WID=" & WordID)

        Dim strRootFolder As String = m_PlugInManager.QueryInformation(LiegObjId.Substring(0, 6), "FMS Baum", "ServerFiles")

        If strRootFolder = String.Empty AndAlso LiegObjId.Length >= 10 Then
            strRootFolder = m_PlugInManager.QueryInformation(LiegObjId.Substring(0, 10), "FMS Baum", "ServerFiles")
        End If
        strRootFolder = Path.Combine(strRootFolder, strCatFolder)

        If Directory.Exists(strRootFolder) Then
            Return strRootFolder
        End If

        Return String.Empty

    End Function


    ''' <summary>
    ''' Shows a preview for the first selected item: when the row carries DocumentData,
    ''' DocumentHelper turns the stored binary into an image; otherwise the thumbnail document's
    ''' file is loaded if its extension is jpg, png or bmp, and any other extension clears the
    ''' preview. Rows with an ID of 0 or less clear it too.
    ''' </summary>
    Private Sub lstItems_MouseClick(sender As Object, e As MouseEventArgs) Handles lstItems.MouseClick
        Try
            If lstItems.SelectedItems.Count > 0 Then
                Dim row As DataRow = CType(lstItems.SelectedItems.Item(0).Tag, DataRow)
                Dim DocID As Integer = row("id")

                If DocID > 0 Then


                    If Not IsDBNull(row("documentdata")) Then
                        Dim img As Bitmap
                        img = CType(DocumentHelper.GetImageFromDatabaseDocument(m_ds, DocID, "Bitmap"), Bitmap)
                        imgPreview.Image = img

                    Else
                        Dim doc As Document = DocumentHelper.LoadDocumentThumbnail(DocID, m_ds)
                        If doc IsNot Nothing Then

                            Dim Ext As String = System.IO.Path.GetExtension(doc.DestFile).ToLower
                            If Ext = ".jpg" OrElse Ext = ".png" OrElse Ext = ".bmp" Then
                                ' A Bitmap built from a stream depends on that stream, so only the
                                ' resized copy is kept and the original bitmap is disposed before
                                ' the stream closes.
                                Using fstrem As New FileStream(doc.DestFile, FileMode.Open, FileAccess.Read)
                                    Dim img As Image
                                    img = New Bitmap(fstrem)
                                    imgPreview.Image = PicResizeByHeight(img, 250)
                                    img.Dispose()
                                End Using
                            Else
                                imgPreview.Image = Nothing
                            End If
                        End If
                    End If

                Else
                    imgPreview.Image = Nothing

                End If
            End If
        Catch ex As Exception
            LogHandler.ShowError(GetType(ucServerFiles), "Fehler beim Laden der Vorschau " & vbNewLine & ex.Message, ex)
        End Try
    End Sub
    ''' <summary>
    ''' Opens the document of the first selected item through DocumentHelper; failures are reported
    ''' through LogHandler.
    ''' </summary>
    Private Sub lstItems_DoubleClick(sender As Object, e As EventArgs) Handles lstItems.DoubleClick
        Try


            If lstItems.SelectedItems.Count > 0 Then
                Dim row As DataRow = CType(lstItems.SelectedItems.Item(0).Tag, DataRow)
                Dim DocID As Integer = row("id")
                DocumentHelper.OpenDocument(DocID, m_ds)
            End If

        Catch ex As Exception
            LogHandler.ShowError(GetType(ucServerFiles), "Die Verknüpfung konnte leider nicht geöffnet werden!" & vbNewLine & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Scales to the given height and keeps the aspect ratio: a 1000x500 image at height 250 gives
    ''' 250 / 500 = 0.5, so width 500. Any error is logged and Nothing is returned.
    ''' </summary>
    Public Function PicResizeByHeight(img As Bitmap, NewHeight As Integer) As Bitmap

        Try
            Dim DefaultImg As Bitmap = img
            Dim NewWidth As Integer = Convert.ToInt32(CDec(NewHeight / DefaultImg.Height) * DefaultImg.Width)
            Dim bmp As New Bitmap(DefaultImg, NewWidth, NewHeight)
            Return bmp
        Catch ex As Exception
            LogHandler.LogError(GetType(ucServerFiles), "Fehler beim Ändern der Bildgröße." & ex.Message, ex)
        End Try
        Return Nothing
    End Function


    ''' <summary>
    ''' Writes one edited grid value back to the selected DataRow, then saves the whole row to ixDoc
    ''' and T_DOC_EXT and creates or updates its reminder appointment. The property's Key names the
    ''' row column; an empty Key means nothing is saved.
    ''' </summary>
    Private Sub prgItem_PropertyValueChanged(s As Object, e As PropertyValueChangedEventArgs) Handles prgItem.PropertyValueChanged


        Try
            Dim prop As CustomProperty = CType(e.ChangedItem.PropertyDescriptor, CustomProperty.CustomPropertyDescriptor).CustomProperty
            Dim row As DataRow = CType(lstItems.SelectedItems.Item(0).Tag, DataRow)
            Dim NeedRefresh As Boolean = False

            If prop.Key <> String.Empty Then
                ' Dates are accepted only as text of two digits, dot, two digits, dot, four digits
                ' that also parses as a date, or as an empty string that clears the field;
                ' anything else restores the old value and the row keeps its date.
                If prop.Key.ToLower Like "datum_*" Then
                    If (IsDate(e.ChangedItem.Value) _
                        AndAlso e.ChangedItem.Value Like "##.##.####") _
                        OrElse e.ChangedItem.Value = String.Empty Then
                        row(prop.Key) = prop.Value
                    Else
                        prop.Value = e.OldValue
                        MsgBox("Das eingegebene Datum ist leider nicht gültig!")
                    End If
                ElseIf row.Table.Columns.Contains(prop.Key) Then
                    ' A new category also resets the sub-category: both lookups use the same
                    ' filter and order so that the WID and Word taken from them belong together,
                    ' and the grid is rebuilt so its word list follows the new category.
                    If prop.Key.ToLower = "categoryid" Then
                        row(prop.Key) = prop.SelectedValue
                        row("category") = prop.Value


                        Dim res As Object = m_ds.GetValue("SELECT WID FROM T_DOC_WORDTOCAT WHERE CategoryID=" & row("CategoryId") & " ORDER BY WORD")
                        Dim strword As Object = m_ds.GetValue("SELECT Word FROM T_DOC_WORDTOCAT WHERE CategoryID=" & row("CategoryId") & " ORDER BY WORD")
                        ' When the category has no words the row keeps its old WID and Word and
                        ' the grid is not rebuilt.
                        If res IsNot Nothing Then
                            row("Word") = strword
                            row("WID") = res
                            NeedRefresh = True
                        End If
                    ElseIf prop.Key.ToLower = "wid" Then
                        row(prop.Key) = prop.SelectedValue
                        row("word") = prop.Value
                    Else
                        row(prop.Key) = prop.Value
                        ' The list text falls back to Name when Label is empty, and the tooltip
                        ' follows the row.
                        lstItems.SelectedItems.Item(0).Text = IIf(row("Label").ToString = String.Empty, row("Name"), row("Label"))
                        lstItems.SelectedItems.Item(0).ToolTipText = row("Tooltip").ToString
                    End If
                End If

                ' Category and word names come from the joined tables when present, else from
                ' ixDoc's own Categories and Words text.
                UpdateLink(row("ID"), IIf(IsDBNull(row("Category")), row("Categories"), row("Category")) & "", IIf(IsDBNull(row("Word")), row("Words"), row("Word")) & "", row("Tooltip") & "", row("Label") & "")
                UpdateExtendedLinkInfo(row("ID"), row("CategoryId"), row("WID"), row("Bezeichnung") & "", row("AZ") & "", row("datum_vertrag") & "", row("datum_beginn") & "", row("datum_ende") & "", row("datum_erinnerung") & "")
                ' tstr becomes the appointment text: Bezeichnung, or Name when it is empty,
                ' followed by whichever AZ and Kurzinfo parts are filled, for example 'N1 AZ: 7
                ' Kurzinfo: T'.
                Dim tstr As String = IIf(row("Bezeichnung").ToString = String.Empty, row("Name"), row("Bezeichnung"))

                If row("AZ") & "" <> String.Empty Then
                    tstr &= " AZ: " & row("AZ")
                End If

                If row("Tooltip") & "" <> String.Empty Then
                    tstr &= " Kurzinfo: " & row("Tooltip")
                End If


                ' Stays Nothing when the reminder field does not hold a date, and Nothing is then
                ' passed on as the appointment date.
                Dim datum_Erinnerung As Date?
                If IsDate(row("Datum_erinnerung")) Then
                    datum_Erinnerung = CDate(row("Datum_erinnerung"))
                End If

                ' An existing appointment for this document ID is updated; otherwise a new one is
                ' saved only when the current user has an e-mail address, which SaveTermin
                ' receives, and a message is shown instead when there is none.
                Dim tblTermine As DataTable = FMTerminLayer.GetTerminByZUIDandBereich(m_ds, row("ID"), "Allgemeine Dokumente", "Dokumente")
                If tblTermine IsNot Nothing AndAlso tblTermine.Rows.Count > 0 Then

                    FMTerminLayer.UpdateTermin(m_ds, "Allgemeine Dokumente", "Dokumente", row("ID"), datum_Erinnerung)
                Else
                    If PlugInManager.Instance.SecurityProvider.CurrentUser IsNot Nothing AndAlso PlugInManager.Instance.SecurityProvider.CurrentUser.EMail <> String.Empty Then
                        FMTerminLayer.SaveTermin(m_ds, "Dokumente", tstr, "Allgemeine Dokumente", datum_Erinnerung, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, row("ID"), "", "Dokumente", PlugInManager.Instance.SecurityProvider.CurrentUser.EMail, "", "", "''", "''", "''", "''", "''", 0, 0, 0, 0)
                    Else
                        MsgBox("Es wurde leider beim Erstellen kein Termindatum angegeben " + vbNewLine + _
                               "und bei ihrem derzeitigen Benutzer wurde keine auch keine EMail Adresse hinterlegt," + vbNewLine + _
                               "dadurch kann der Termin jetzt nicht erstellt werden!", MsgBoxStyle.Exclamation, "Termin erstellen...")
                    End If
                End If

                ' Rebuilds the grid after a category change so the sub-category entry shows the
                ' new word and word list.
                If NeedRefresh Then
                    ListContentChanged()
                End If

            End If
        Catch ex As Exception

        End Try
    End Sub

    Public Sub UpgradeElementProperties(ByVal BaseElement As ISHGBase, ByVal Values As ISHTypeDescriptor) Implements ISH.PlugInLib.IPlugIn.UpgradeElementProperties

    End Sub
End Class
