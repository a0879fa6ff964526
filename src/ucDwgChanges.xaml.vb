' Code-behind for a WPF user control that filters two data grids. Each checkbox, date picker or
' combo box event rebuilds a complete row-filter expression from the current state of the controls
' and assigns it to ManualFilter on dvfChanges or dvfUebernahme. FilterDgChanges turns the ID
' selected in each combo box into the matching text value by looking it up in the view model
' tables reached through DC. FilterDgUebernahme uses only checkboxes and date pickers.
Imports System.ComponentModel
Imports System.Globalization

Public Class ucDwgChanges
    Public Property IsInitialized As Boolean = False

    ''' <summary>
    ''' Re-entrancy guard for FilterCombo_SelectionChanged. Resetting a combo's SelectedValue there
    ''' raises SelectionChanged again, and this flag makes that nested call do nothing.
    ''' </summary>
    Private Property ChangingSelectionCmbRKV_ID As Boolean = False

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Set only after InitializeComponent, so selection events raised while the XAML controls
        ' are still being built skip FilterDgChanges.
        IsInitialized = True

        ' Only columns declared explicitly on the grids are shown; none are created from the bound
        ' data's fields.
        dgChanges.AutoGenerateColumns = False
        dgUebernahme.AutoGenerateColumns = False
    End Sub

#Region "Commmon"

    Public ReadOnly Property DC As DwgChangesViewModel
        Get
            ' CType throws if DataContext holds an object of another type. If DataContext is
            ' Nothing, the property returns Nothing.
            Return CType(DataContext, DwgChangesViewModel)
        End Get
    End Property

#End Region

#Region "Filter"

    Public Property RKVIDSelection As Integer
        Get
            Return m_RKVIDSelection
        End Get
        Set(Value As Integer)
            m_RKVIDSelection = Value
        End Set
    End Property
    Private Property m_RKVIDSelection As Integer


    Public Property BenutzerSelection As Integer
        Get
            Return m_BenutzerSelection
        End Get
        Set(Value As Integer)
            m_BenutzerSelection = Value
        End Set
    End Property
    Private Property m_BenutzerSelection As Integer

    Public Property SourceSelection As Integer
        Get
            Return m_SourceSelection
        End Get
        Set(Value As Integer)
            m_SourceSelection = Value
        End Set
    End Property
    Private Property m_SourceSelection As Integer

    Private Sub NGG_Toggle(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        FilterDgChanges()
        ' Marks the routed event as handled, so it stops bubbling to parent elements.
        e.Handled = True
    End Sub

    Private Sub FU_Toggle(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        FilterDgUebernahme()
        e.Handled = True
    End Sub

    Private Sub FilterDgChanges()
        If IsInitialized Then
            Dim Filter As String = ""
            ' Each combo must hold a SelectedValue whose string form parses as an integer, or
            ' Integer.Parse throws. The value -1 means no restriction.
            Dim RKV_ID As Integer? = Integer.Parse(CStr(cmbRKVID.SelectedValue))
            Dim Benutzer As Integer? = Integer.Parse(CStr(cmbBenutzer.SelectedValue))
            Dim Source As Integer? = Integer.Parse(CStr(cmbSource.SelectedValue))

            Dim AtLeastOneChecked As Boolean = False
            ' Brackets the status conditions so that the AND terms added later apply to the whole
            ' OR group. For example, with Neu and Geloescht checked this produces "(AREA_NEW =
            ' true OR AREA_DELETED = true)" with line breaks.
            If chkNeu.IsChecked OrElse chkGeaendert.IsChecked OrElse chkGeloescht.IsChecked Then
                AtLeastOneChecked = True
                Filter += "("
            End If

            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ' Begrenzung nach Änderungsstatus
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            If chkNeu.IsChecked Then
                Filter += "AREA_NEW = true" + vbNewLine
            End If
            If chkGeaendert.IsChecked Then
                ' An OR is needed only when an earlier status term exists. A lone "(" contains no
                ' newline, but every term appended ends with one, so the first checked term never
                ' gets a leading OR.
                If Filter IsNot String.Empty AndAlso Filter.Contains(vbNewLine) Then
                    Filter += " OR "
                End If
                Filter += "AREA_CHANGED = true" + vbNewLine
            End If
            If chkGeloescht.IsChecked Then
                If Filter IsNot String.Empty AndAlso Filter.Contains(vbNewLine) Then
                    Filter += " OR "
                End If
                Filter += "AREA_DELETED = true" + vbNewLine
            End If
            If AtLeastOneChecked Then
                Filter += ")"
            End If

            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ' Begrenzung nach Datumsbereich
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            If dtpChangesVon.SelectedDate IsNot Nothing Then
                If Filter IsNot String.Empty Then
                    Filter += " AND "
                End If
                ' Uses an invariant MM/dd/yyyy date literal in # delimiters. The Von bound starts
                ' at 00:00:00 and the Bis bound below ends at 23:59:59, so both selected days are
                ' fully included.
                Filter += "Date_Ueb >= #" + dtpChangesVon.SelectedDate.Value.ToString("MM/dd/yyyy", CultureInfo.InvariantCulture) + " 00:00:00#" + vbNewLine
            End If
            If dtpChangesBis.SelectedDate IsNot Nothing Then
                If Filter IsNot String.Empty Then
                    Filter += " AND "
                End If
                Filter += "Date_Ueb <= #" + dtpChangesBis.SelectedDate.Value.ToString("MM/dd/yyyy", CultureInfo.InvariantCulture) + " 23:59:59#" + vbNewLine
            End If


            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ' Begrenzung nach Objektschlüssel (Bereich), Benutzer und Datenquelle, falls ein Wert selektiert bzw. Eintrag gewählt ist
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ' Datei-Id, richtigerweise Objektschlüssel
            If RKV_ID.HasValue AndAlso RKV_ID <> -1 Then
                ' Finds the row whose ID equals the selected value and takes its RKV_ID text.
                ' Index (0) throws if no row matches.
                Dim rkv As String = CStr(DC.RKVIDS.Select("ID = " & RKV_ID.ToString)(0)("RKV_ID"))
                If Filter IsNot String.Empty Then
                    Filter += " AND "
                End If
                ' Doubling single quotes keeps a quote inside the value from ending the string
                ' literal in the filter expression.
                Filter += "RKV_ID = '" + rkv.Replace("'", "''") + "'" + vbNewLine
            End If
            ' Benutzer
            If Benutzer.HasValue AndAlso Benutzer <> -1 Then
                Dim userName As String = CStr(DC.BenutzerValues.Select("ID = " & Benutzer.ToString)(0)("Ueb_User"))
                If Filter IsNot String.Empty Then
                    Filter += " AND "
                End If
                Filter += "Ueb_User = '" + userName.Replace("'", "''") + "'" + vbNewLine
            End If
            ' Herkunft
            If Source.HasValue AndAlso Source <> -1 Then
                Dim sourceName As String = CStr(DC.SourceValues.Select("ID = " & Source.ToString)(0)("SOURCE"))
                If Filter IsNot String.Empty Then
                    Filter += " AND "
                End If
                Filter += "SOURCE = '" + sourceName.Replace("'", "''") + "'" + vbNewLine
            End If

            ' Replaces any previous filter. If no control restricts anything, this is an empty
            ' string.
            dvfChanges.ManualFilter = Filter
        End If
    End Sub

    ''' <summary>
    ''' Has no IsInitialized check. Unlike the status OR group above, the two status checks here are
    ''' combined with AND, so checking both keeps only rows where FREIGEGEBEN and UEBERTRAGEN are
    ''' both non-null.
    ''' </summary>
    Private Sub FilterDgUebernahme()
        Dim Filter As String = ""

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' Begrenzung nach Status
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        If chkFreigegeben.IsChecked Then
            If Filter IsNot String.Empty Then
                Filter += " AND "
            End If
            Filter += "FREIGEGEBEN IS NOT null" + vbNewLine
        End If
        If chkUebertragen.IsChecked Then
            If Filter IsNot String.Empty Then
                Filter += " AND "
            End If
            Filter += "UEBERTRAGEN IS NOT null" + vbNewLine
        End If


        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' Begrenzung nach Datumsbereich
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        If dtpUebertragenVon.SelectedDate IsNot Nothing Then
            If Filter IsNot String.Empty Then
                Filter += " AND "
            End If
            Filter += "CRDAT >= #" + dtpUebertragenVon.SelectedDate.Value.ToString("MM/dd/yyyy", CultureInfo.InvariantCulture) + " 00:00:00#" + vbNewLine
        End If
        If dtpUebertragenBis.SelectedDate IsNot Nothing Then
            If Filter IsNot String.Empty Then
                Filter += " AND "
            End If
            Filter += "CRDAT <= #" + dtpUebertragenBis.SelectedDate.Value.ToString("MM/dd/yyyy", CultureInfo.InvariantCulture) + " 23:59:59#" + vbNewLine
        End If

        dvfUebernahme.ManualFilter = Filter
    End Sub

    Private Sub FilterCombo_SelectionChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs)
        If Me.ChangingSelectionCmbRKV_ID = False Then
            Me.ChangingSelectionCmbRKV_ID = True
            ' When the selection is cleared (an item was removed and none added), the combo is set
            ' back to -1. That assignment raises this event again, and the guard flag turns that
            ' nested call into a no-op, so the filter is rebuilt only once.
            If (e.RemovedItems.Count > 0) AndAlso (e.AddedItems.Count = 0) Then
                DirectCast(sender, System.Windows.Controls.ComboBox).SelectedValue = -1
            End If
            FilterDgChanges()
            Me.ChangingSelectionCmbRKV_ID = False
        End If
    End Sub
    ''' <summary>
    ''' Any change to either transfer date picker rebuilds the whole transfer filter from the
    ''' current control state.
    ''' </summary>
    Private Sub FilterUebernahmeDatePicker_SelectedDateChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs)
        FilterDgUebernahme()
    End Sub

    ''' <summary>
    ''' Any change to either change-date picker rebuilds the change filter. While IsInitialized is
    ''' False, that call does nothing.
    ''' </summary>
    Private Sub FilterChangesDatePicker_SelectedDateChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs)
        FilterDgChanges()
    End Sub

#End Region

End Class
