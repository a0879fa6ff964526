Imports System.Windows.Forms
Imports ISH.XMLStructure

Public Class FReportDesigner

    ''' <summary>
    ''' Sets the designer's data source after InitializeComponent, since UcReportDesigner1 exists
    ''' only from then on.
    ''' </summary>
    Public Sub New(ds as ISHDataSource)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        UcReportDesigner1.DataSource = ds
    End Sub
End Class
