' Stand-in for the host framework's report viewer (ISH.BLL.DRARALIO), which is not to be had: a
' plain window that lists the reports in the reports folder, loads the chosen report's data set
' and shows it as a table. A report is a file <ReportName>.sql in the reports folder: its first
' line "-- DataSet: <name>" names the data set, the rest is the query; {FLOORIDS} and {IDS} in it
' stand for the floor ids and the selected element ids (as SQL IN lists).
Imports System.Data.Common

Namespace ISH.BLL.DRARALIO

    Public Enum ReportWindowStyle
        Normal
        Embedded
    End Enum

    Public Class UpdateReportDataSetEventArgs
        Inherits EventArgs
        Public ReadOnly Property ReportName As String
        Public ReadOnly Property DataSetName As String
        Public ReadOnly Property Data As DataTable
        Public Property UpdatedData As DataTable
        Public Sub New(ByVal reportName As String, ByVal dataSetName As String, ByVal data As DataTable)
            Me.ReportName = reportName
            Me.DataSetName = dataSetName
            Me.Data = data
        End Sub
    End Class

    Public Class FReports
        Inherits Form

        Public Event UpdateReportDataSetEvent As EventHandler(Of UpdateReportDataSetEventArgs)
        Public Event ReportNameChangedEvent As EventHandler

        Private ReadOnly m_ReportPath As String
        Private ReadOnly m_FloorIds As String()
        Private ReadOnly m_Connection As DbConnection
        Private ReadOnly m_IdsIn As String
        Private ReadOnly m_Reports As New ComboBox With {.Dock = DockStyle.Top, .DropDownStyle = ComboBoxStyle.DropDownList}
        Private ReadOnly m_Grid As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False}

        ''' <summary>The table shown for the current report.</summary>
        Public ReadOnly Property ShownData As DataTable
            Get
                Return TryCast(m_Grid.DataSource, DataTable)
            End Get
        End Property

        Public Sub New(ByVal reportPath As String, ByVal application As String, ByVal floorIds As String(), ByVal connection As DbConnection, ByVal idsIn As String, ByVal filter As String, ByVal style As ReportWindowStyle, ByVal reportId As Integer)
            m_ReportPath = reportPath
            m_FloorIds = floorIds
            m_Connection = connection
            m_IdsIn = idsIn
            Text = "Berichte"
            Width = 900
            Height = 600
            Controls.Add(m_Grid)
            Controls.Add(m_Reports)
            If IO.Directory.Exists(reportPath) Then
                For Each f As String In IO.Directory.GetFiles(reportPath, "*.sql").OrderBy(Function(x) x)
                    m_Reports.Items.Add(IO.Path.GetFileNameWithoutExtension(f))
                Next
            End If
            AddHandler m_Reports.SelectedIndexChanged, Sub() ShowReport(CStr(m_Reports.SelectedItem))
        End Sub

        Public Sub SetEnabledStatusAll(ByVal enabled As Boolean)
            For Each c As Control In Controls
                c.Enabled = enabled
            Next
        End Sub

        Protected Overrides Sub OnShown(e As EventArgs)
            MyBase.OnShown(e)
            If m_Reports.Items.Count > 0 AndAlso m_Reports.SelectedIndex < 0 Then m_Reports.SelectedIndex = 0
        End Sub

        ''' <summary>Loads the report's data set, lets the listeners update it and shows the result.</summary>
        Public Sub ShowReport(ByVal reportName As String)
            If m_Reports.SelectedItem Is Nothing OrElse CStr(m_Reports.SelectedItem) <> reportName Then m_Reports.SelectedItem = reportName
            RaiseEvent ReportNameChangedEvent(Me, EventArgs.Empty)
            Dim lines As String() = IO.File.ReadAllLines(IO.Path.Combine(m_ReportPath, reportName & ".sql"))
            Dim dataSetName As String = lines(0).Substring(lines(0).IndexOf(":") + 1).Trim
            Dim floorIn As String = String.Join(",", From f In m_FloorIds Where f.Trim <> "" Select f.Trim)
            Dim sql As String = String.Join(vbLf, lines.Skip(1)).Replace("{FLOORIDS}", If(floorIn = "", "''", floorIn)).Replace("{IDS}", If(m_IdsIn = "", "''", m_IdsIn))
            Dim dt As New DataTable(dataSetName)
            m_Connection.Open()
            Try
                Using cmd As DbCommand = m_Connection.CreateCommand
                    cmd.CommandText = sql
                    Using r As DbDataReader = cmd.ExecuteReader
                        dt.Load(r)
                    End Using
                End Using
            Finally
                m_Connection.Close()
            End Try
            Dim e As New UpdateReportDataSetEventArgs(reportName, dataSetName, dt)
            RaiseEvent UpdateReportDataSetEvent(Me, e)
            m_Grid.DataSource = If(e.UpdatedData, dt)
        End Sub
    End Class

End Namespace
