' Shows the system messages from t_fm_sysmsg in an editable grid, where the user picks recipient
' users, groups and DOX groups for each row and then saves new or changed rows. The constructor
' stores the data source. Load sets up the grid and calls FillList, which queries the messages
' with the sender's name joined in and binds the resulting DataTable. Clicking a recipient cell
' opens a selection dialog and writes the chosen IDs into the bound row. OK runs SaveValues, which
' writes each added or modified row through DBLayerSYSMSG and closes the dialog only if every row
' passes.
Imports System.ComponentModel

Imports System.Data
Imports ISH.XMLStructure
Imports System.Windows.Forms
Imports ISH.PlugInLib

Public Class FSysMsgList

    ''' <summary>
    ''' Set once in the constructor and used for the list query, the selection dialogs and the
    ''' saves.
    ''' </summary>
    Private m_ds As ISHDataSource

    Public Sub New(ByVal ds As ISHDataSource)
        InitializeComponent()

        m_ds = ds

    End Sub
    Private Sub FSysMsgList_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        dgMsg.AutoGenerateColumns = False
        ' The checkbox column maps checked and unchecked to MsgState, so the bound STATE column
        ' holds 20 or 10 instead of a Boolean.
        colDeleted.FalseValue = MsgState.Normal
        colDeleted.TrueValue = MsgState.Deleted
        colDeleted.ValueType = GetType(MsgState)
        ISH.Tools.DataGridViewTools.DoubleBuffered(dgMsg, True)
        FillList()
    End Sub
    Private Sub FillList()
        Dim strselect As String
        strselect = "select m.*,user_c.name as FromUserName from t_fm_sysmsg as m" & vbCrLf
        strselect &= "left join ixuser as user_c on m.from_user=user_c.id" & vbCrLf
        strselect &= "order by m.crdat desc" & vbCrLf
        Dim dt As DataTable = m_ds.RunQuery(strselect)
        ' These defaults give rows added in the grid the current user as sender and STATE 10
        ' (Normal) before the user types anything.
        dt.Columns("FROM_USER").DefaultValue = PlugInManager.Instance.SecurityProvider.CurrentUser.ID
        dt.Columns("STATE").DefaultValue = CInt(MsgState.Normal)
        dgMsg.DataSource = dt
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        If SaveValues() Then
            DialogResult = DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        DialogResult = DialogResult.Cancel
        Close()
    End Sub

    Private Sub dgMsg_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgMsg.CellClick
        ' A RowIndex of -1 is the header row, which has no bound item.
        If e.RowIndex >= 0 Then
            ' Changes go through row.Row, so the underlying DataRow becomes Modified or stays
            ' Added, which is what SaveValues checks.
            Dim row As DataRowView = CType(dgMsg.Rows(e.RowIndex).DataBoundItem, DataRowView)
            Select Case e.ColumnIndex
                Case colUsers.Index
                    Dim fSelUsr As New FSelectNewUser(m_ds, "ixUser", "ID", "Name,DSTNRZK,Organisation", "Name,Dienststelle,Organisation", "Name", "User")
                    fSelUsr.SelectedIds = row("USERS").ToString
                    If fSelUsr.ShowDialog = Windows.Forms.DialogResult.OK Then
                        row.Row("USERS") = fSelUsr.SelectedIds
                        ' An empty selection is stored as DBNull, so SaveValues' IsDBNull test
                        ' treats the row as having no recipient of this kind.
                        If row.Row("USERS") = String.Empty Then
                            row.Row("USERS") = DBNull.Value
                        End If
                    End If
                    fSelUsr.Dispose()
                Case colGroups.Index
                    Dim fSelGrp As New FSelectNewUser(m_ds, "ixGroup", "ID", "Name,Remark", "Name,Beschreibung", "Name", "Group")
                    fSelGrp.SelectedIds = row("GROUPS").ToString
                    If fSelGrp.ShowDialog = Windows.Forms.DialogResult.OK Then
                        row.Row("GROUPS") = fSelGrp.SelectedIds
                        If row.Row("GROUPS") = String.Empty Then
                            row.Row("GROUPS") = DBNull.Value
                        End If
                    End If
                    fSelGrp.Dispose()
                Case colDOXGroups.Index
                    Dim fSelDOXGrp As New FSelectNewUser(m_ds, "TORTERIO_DOX.GROUPS", "ID", "Name,Description", "Name,Beschreibung", "Name", "DoxGroup")
                    fSelDOXGrp.SelectedIds = row("DOXGROUPS").ToString
                    If fSelDOXGrp.ShowDialog = Windows.Forms.DialogResult.OK Then
                        row.Row("DOXGROUPS") = fSelDOXGrp.SelectedIds
                        If row.Row("DOXGROUPS") = String.Empty Then
                            row.Row("DOXGROUPS") = DBNull.Value
                        End If
                    End If
                    fSelDOXGrp.Dispose()
            End Select
        End If
    End Sub

    ''' <summary>
    ''' The Catch path falls off the end, so the function returns False and the dialog stays open.
    ''' </summary>
    Private Function SaveValues() As Boolean
        Try
            Dim dt As DataTable = CType(dgMsg.DataSource, DataTable)
            For Each row As DataRow In dt.Rows
                Select Case row.RowState
                    Case DataRowState.Added
                        ' At least one of the three recipient columns must be filled. The first
                        ' row that fails stops the loop, and rows already written stay in their
                        ' pending state because AcceptChanges is skipped.
                        If IsDBNull(row.Item("USERS")) AndAlso IsDBNull(row.Item("GROUPS")) AndAlso IsDBNull(row.Item("DOXGROUPS")) Then
                            MsgBox("Bitte wählen Sie bei der neuen Meldung" & vbCrLf & "mindestens einen Benutzer oder eine Gruppe aus.", MsgBoxStyle.Exclamation, "Systemmeldungen...")
                            Return False
                        End If
                        ' Overwrites the sender even if the grid default or the user set a
                        ' different value.
                        row("FROM_USER") = PlugInManager.Instance.SecurityProvider.CurrentUser.ID
                        ' START_DATE is filled with the current time only when left empty.
                        If IsDBNull(row.Item("START_DATE")) Then
                            row.Item("START_DATE") = Now()
                        End If
                        row("CRUID") = PlugInManager.Instance.SecurityProvider.CurrentUser.ID
                        row("CRDAT") = Now
                        row("CHUID") = PlugInManager.Instance.SecurityProvider.CurrentUser.ID
                        row("CHDAT") = Now
                        DBLayerSYSMSG.InsertUpdateSysMsg(m_ds, row)
                    Case DataRowState.Modified
                        If IsDBNull(row.Item("USERS")) AndAlso IsDBNull(row.Item("GROUPS")) AndAlso IsDBNull(row.Item("DOXGROUPS")) Then
                            MsgBox("Bitte wählen Sie bei der bearbeiteten Meldung" & vbCrLf & "mindestens einen Benutzer oder eine Gruppe aus.", MsgBoxStyle.Exclamation, "Systemmeldungen...")
                            Return False
                        End If
                        row("CHUID") = PlugInManager.Instance.SecurityProvider.CurrentUser.ID
                        row("CHDAT") = Now
                        DBLayerSYSMSG.InsertUpdateSysMsg(m_ds, row)
                End Select
            Next
            ' Resets every row to Unchanged, so pressing OK again will not write the same rows
            ' twice.
            dt.AcceptChanges()
            Return True
        Catch ex As Exception
            ISH.LogHandler.ShowError(GetType(FSysMsgList), "Fehler beim Speichern der Meldungen.", ex)
        End Try
    End Function

    ''' <summary>
    ''' The Integer values are what the STATE column stores: 10 for Normal and 20 for Deleted.
    ''' </summary>
    Public Enum MsgState As Integer
        Normal = 10
        Deleted = 20
    End Enum
End Class
