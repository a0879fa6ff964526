' Presents plan transfers and their recorded changes to a data-bound view through
' INotifyPropertyChanged and two Prism commands. The constructor stores the data source and loads
' the transfer list. Choosing a transfer through SelectedPlanUebernahme fetches its changes, and
' assigning Chaenges in turn signals the three derived lookup tables so the view rebuilds its
' filter choices. Reload re-queries the list and restores the selection by AUTOID, which fetches
' the changes again. Release marks the selected transfer through the business layer and reports
' the outcome in a message box.
Imports System.ComponentModel
Imports ISH.XMLStructure
Imports Microsoft.Practices.Prism.Commands

#Region "ENUMS / DELEGATES / EVENTARGS"
#End Region
#Region "STRUCTS"
#End Region
Public Class DwgChangesViewModel
    Implements INotifyPropertyChanged


    Private m_PlanUebernahme As DataView
    Public Property PlanUebernahme As DataView
        Get
            Return m_PlanUebernahme
        End Get
        Set(ByVal value As DataView)
            m_PlanUebernahme = value
            OnPropertyChanged("PlanUebernahme")
        End Set
    End Property

    Private m_Chaenges As DataView
    Public Property Chaenges As DataView
        Get
            Return m_Chaenges
        End Get
        Set(ByVal value As DataView)
            m_Chaenges = value
            OnPropertyChanged("Chaenges")
            ' RKVIDS, BenutzerValues and SourceValues are recomputed from the changes on every
            ' read rather than stored, so they must be re-signalled whenever the changes view is
            ' replaced.
            OnPropertyChanged("RKVIDS")
            OnPropertyChanged("BenutzerValues")
            OnPropertyChanged("SourceValues")


        End Set
    End Property

    Private m_SelectedPlanUebernahme As DataRowView
    Public Property SelectedPlanUebernahme As DataRowView
        Get
            Return m_SelectedPlanUebernahme
        End Get
        Set(ByVal value As DataRowView)
            m_SelectedPlanUebernahme = value

            ' Changes are loaded before the selection is announced, so the Chaenges notifications
            ' for the new row are raised first. A Nothing selection clears the changes.
            LoadChaenges()
            OnPropertyChanged("SelectedPlanUebernahme")

        End Set
    End Property

    Private m_UebertragenFilterItems As DataTable
    Public Property UebertragenFilterItems As DataTable
        Get
            Return m_UebertragenFilterItems
        End Get
        Set(ByVal value As DataTable)
            m_UebertragenFilterItems = value
            OnPropertyChanged("UebertragenFilterItems")
        End Set
    End Property

    Public ReadOnly Property BenutzerValues As DataTable
        Get
            Return GetColAuflistung("Ueb_User")
        End Get
    End Property

    Public ReadOnly Property SourceValues As DataTable
        Get
            Return GetColAuflistung("SOURCE")
        End Get
    End Property

    Public ReadOnly Property RKVIDS As DataTable
        Get
            Return GetColAuflistung("RKV_ID")

        End Get
    End Property

    Sub New()
    End Sub

    Sub New(ds As ISHDataSource)
        MyClass.New
        ' The data source must be stored before loading, because LoadPlanUebernahme queries
        ' through m_ds.
        m_ds = ds
        LoadPlanUebernahme
    End Sub

    Protected m_ds As ISHDataSource

#Region "Functions"
    ''' <summary>
    ''' Builds a fresh distinct-value list for one column on each call. The first row is a
    ''' placeholder with ID -1, followed by one row per distinct value in first-seen order with IDs
    ''' counting from 0. For values A, B, A the result is (-1, keine Auswahl), (0, A), (1, B). It
    ''' reads Chaenges.Table.Rows, so rows hidden by a filter on the view still contribute.
    ''' </summary>
    Private Function GetColAuflistung(ByRef ColName As String) As DataTable
        Dim dt As New DataTable
        Dim iID As Integer = 0
        dt.Columns.Add("ID", GetType(Integer))
        dt.Columns.Add(ColName, GetType(String))

        Dim dr As DataRow = dt.NewRow
        dr("ID") = -1
        dr(ColName) = "keine Auswahl"
        dt.Rows.Add(dr)

        If Chaenges IsNot Nothing Then
            For Each r As DataRow In Chaenges.Table.Rows
                ' Single quotes are doubled so the value can sit inside the quoted Select
                ' expression. A value equal to the placeholder text matches the first row and is
                ' not added again.
                If dt.Select(ColName & " = '" & r(ColName).ToString.Replace("'", "''") & "'").Length <= 0 Then
                    Dim drr As DataRow = dt.NewRow
                    drr("ID") = iID
                    drr(ColName) = r(ColName).ToString
                    dt.Rows.Add(drr)
                    iID += 1
                End If
            Next
        End If

        Return dt
    End Function

    Private Sub LoadPlanUebernahme()
        Dim dt As DataTable = ISH.BLL.FMDwgChange.SelectPlanUebernahme(m_ds)
        If dt IsNot Nothing Then
            ' The AUTOID of the current selection is captured before the view is replaced. A value
            ' of -1 means nothing was selected, as on the first load from the constructor.
            Dim SelctIDX As Integer = CType(If(SelectedPlanUebernahme IsNot Nothing,
                                 SelectedPlanUebernahme("AUTOID"),
                                 -1), Integer)

            PlanUebernahme = dt.DefaultView
            If SelctIDX >= 0 Then
                ' DataView.Find searches on the sort key, so the view must be sorted by AUTOID
                ' first. Assigning the found row goes through the property setter and reloads its
                ' changes. If the row no longer exists, the earlier selection object is left in
                ' place.
                PlanUebernahme.Sort = "AUTOID"
                Dim RowIDX As Integer = PlanUebernahme.Find(SelctIDX)
                If RowIDX >= 0 Then
                    SelectedPlanUebernahme = PlanUebernahme(RowIDX)
                End If
            End If
        Else
            ' Only the list is cleared here; the selected row and its changes are left as they
            ' were.
            PlanUebernahme = Nothing
        End If
    End Sub

    Private Sub LoadChaenges()
        Dim dt As DataTable = Nothing
        If m_SelectedPlanUebernahme IsNot Nothing Then
            ' The business layer is asked for the changes of the selected transfer by its AUTOID.
            ' With no selection, dt stays Nothing and the changes view is cleared.
            dt = ISH.BLL.FMDwgChange.SelectPlanChanges(m_ds, CInt(m_SelectedPlanUebernahme("AUTOID")))
        End If
        If dt IsNot Nothing Then
            Chaenges = dt.DefaultView
        Else
            Chaenges = Nothing
        End If
    End Sub
#End Region

#Region "RELEASECOMMAND"
    Private m_ReleaseCommand As New DelegateCommand(Of Object)(AddressOf OnRelease, AddressOf OnCanRelease)

    Public ReadOnly Property ReleaseCommand As DelegateCommand(Of Object)
        Get
            Return m_ReleaseCommand
        End Get
    End Property

    Private Sub OnRelease(ByVal param As Object)


        Try
            ' The command is always executable, so a missing selection is handled here with a
            ' warning rather than through CanExecute.
            If m_SelectedPlanUebernahme IsNot Nothing Then

                ISH.BLL.FMDwgChange.SetPlanUbernahmeFreigegeben(m_ds, CInt(m_SelectedPlanUebernahme("AUTOID")))
                MsgBox("Planübernahme freigegeben!", vbInformation)
            Else
                MsgBox("Es wurde keine Planübernahme ausgewählt!", vbExclamation)
            End If

        Catch ex As Exception
            ' Any failure from the business layer is routed to the shared error display instead of
            ' propagating to the command caller.
            ISH.LogHandler.ShowError(GetType(DwgChangesViewModel), "Fehler beim Freigeben.", ex)
        End Try
    End Sub

    Private Function OnCanRelease(ByVal param As Object) As Boolean
        Return True
    End Function
#End Region


#Region "RELOADCOMMAND"
    Private m_ReloadCommand As New DelegateCommand(Of Object)(AddressOf OnReload, AddressOf OnCanReload)

    Public ReadOnly Property ReloadCommand As DelegateCommand(Of Object)
        Get
            Return m_ReloadCommand
        End Get
    End Property

    Private Sub OnReload(ByVal param As Object)


        Try
            ' Reloading restores the selection and, through its setter, re-fetches the changes, so
            ' both lists refresh.
            LoadPlanUebernahme()

        Catch ex As Exception
            ISH.LogHandler.ShowError(GetType(DwgChangesViewModel), "Fehler beim Neu laden.", ex)
        End Try
    End Sub

    Private Function OnCanReload(ByVal param As Object) As Boolean
        Return True
    End Function
#End Region

#Region "PropertyChangedEventHandler"
    Public Event PropertyChanged As PropertyChangedEventHandler _
    Implements INotifyPropertyChanged.PropertyChanged
    Protected Overridable Sub OnPropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

#End Region

End Class
