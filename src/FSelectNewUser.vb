Imports ISH.XMLStructure

''' <summary>
''' Lets the user tick rows of a table (users, groups or DOX groups). The table's given columns
''' are shown under the given headers, sorted by the sort column. SelectedIds holds the ids of
''' the ticked rows, comma-separated: set before ShowDialog it ticks those rows, read after OK
''' it gives the choice.
''' </summary>
Public Class FSelectNewUser

    Private m_ds As ISHDataSource
    Private m_IdColumn As String
    Private m_dt As DataTable

    Public Sub New(ByVal ds As ISHDataSource, ByVal table As String, ByVal idColumn As String, ByVal columns As String, ByVal headers As String, ByVal sortColumn As String, ByVal kind As String)
        InitializeComponent()

        m_ds = ds
        m_IdColumn = idColumn

        Select Case kind
            Case "User"
                Me.Text = "Benutzer auswählen"
            Case "Group"
                Me.Text = "Gruppen auswählen"
            Case "DoxGroup"
                Me.Text = "DOX-Gruppen auswählen"
        End Select

        dgList.AutoGenerateColumns = False
        Dim colNames() As String = columns.Split(",")
        Dim headerTexts() As String = headers.Split(",")
        For i As Integer = 0 To colNames.Length - 1
            Dim col As New DataGridViewTextBoxColumn
            col.DataPropertyName = colNames(i).Trim
            col.HeaderText = If(i < headerTexts.Length, headerTexts(i).Trim, colNames(i).Trim)
            col.Name = "col" & colNames(i).Trim
            col.ReadOnly = True
            col.Width = 150
            dgList.Columns.Add(col)
        Next

        ' Table and column names come from the caller's code, not from user input.
        Dim strselect As String = "select " & idColumn & "," & columns & " from " & table & " order by " & sortColumn
        m_dt = m_ds.RunQuery(strselect)
        If m_dt Is Nothing Then
            m_dt = New DataTable
            m_dt.Columns.Add(idColumn)
        End If
        m_dt.Columns.Add("SELECTED", GetType(Boolean)).DefaultValue = False
        For Each row As DataRow In m_dt.Rows
            row("SELECTED") = False
        Next
        dgList.DataSource = m_dt
    End Sub

    ''' <summary>
    ''' The ids of the ticked rows, comma-separated ("" when none is ticked).
    ''' </summary>
    Public Property SelectedIds As String
        Get
            Dim ids As New List(Of String)
            For Each row As DataRow In m_dt.Rows
                If CBool(row("SELECTED")) Then
                    ids.Add(row(m_IdColumn).ToString)
                End If
            Next
            Return String.Join(",", ids)
        End Get
        Set(value As String)
            Dim ids As New List(Of String)
            For Each id As String In If(value, "").Split(",")
                If id.Trim <> String.Empty Then
                    ids.Add(id.Trim)
                End If
            Next
            For Each row As DataRow In m_dt.Rows
                row("SELECTED") = ids.Contains(row(m_IdColumn).ToString)
            Next
        End Set
    End Property

    Private Sub dgList_CurrentCellDirtyStateChanged(sender As Object, e As EventArgs) Handles dgList.CurrentCellDirtyStateChanged
        ' A tick is written to the row at once, not only when the cell is left.
        If dgList.IsCurrentCellDirty Then
            dgList.CommitEdit(DataGridViewDataErrorContexts.Commit)
        End If
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        dgList.EndEdit()
        DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        DialogResult = DialogResult.Cancel
        Close()
    End Sub
End Class
