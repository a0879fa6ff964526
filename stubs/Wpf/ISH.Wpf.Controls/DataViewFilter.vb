' Stand-in for the framework's WPF DataViewFilter control (assembly ISH.Wpf.Controls), which is not
' to be had. It holds a text box; the typed text and ManualFilter together become the RowFilter of
' the DataView that is set (or bound) as its ItemsSource, also when a new view is set.
Namespace ISH.Wpf.Controls

    Public Class DataViewFilter
        Inherits System.Windows.Controls.UserControl

        Private ReadOnly m_Text As New System.Windows.Controls.TextBox
        Private m_ManualFilter As String = ""

        Public Sub New()
            Content = m_Text
            AddHandler m_Text.TextChanged, Sub() ApplyFilter()
        End Sub

        Public Shared ReadOnly ItemsSourceProperty As System.Windows.DependencyProperty =
            System.Windows.DependencyProperty.Register("ItemsSource", GetType(System.Data.DataView), GetType(DataViewFilter),
                New System.Windows.PropertyMetadata(Nothing, Sub(d, e) DirectCast(d, DataViewFilter).ApplyFilter()))

        Public Property ItemsSource As System.Data.DataView
            Get
                Return CType(GetValue(ItemsSourceProperty), System.Data.DataView)
            End Get
            Set(value As System.Data.DataView)
                SetValue(ItemsSourceProperty, value)
            End Set
        End Property

        Public Property ManualFilter As String
            Get
                Return m_ManualFilter
            End Get
            Set(value As String)
                m_ManualFilter = value
                ApplyFilter()
            End Set
        End Property

        Private Sub ApplyFilter()
            If ItemsSource Is Nothing Then Return
            Dim parts As New List(Of String)
            If Not String.IsNullOrEmpty(m_ManualFilter) Then parts.Add("(" & m_ManualFilter & ")")
            If m_Text.Text <> "" Then
                Dim t As String = m_Text.Text.Replace("'", "''")
                Dim cols As New List(Of String)
                For Each c As System.Data.DataColumn In ItemsSource.Table.Columns
                    cols.Add(String.Format("CONVERT([{0}], 'System.String') LIKE '%{1}%'", c.ColumnName, t))
                Next
                If cols.Count > 0 Then parts.Add("(" & String.Join(" OR ", cols) & ")")
            End If
            ItemsSource.RowFilter = String.Join(" AND ", parts)
        End Sub
    End Class

End Namespace
