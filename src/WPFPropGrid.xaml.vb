' Code-behind that exposes the XAML's property grid prgTest so outside code can configure what it
' shows.
Imports Microsoft.Windows.Controls.PropertyGrid
Public Partial Class WPFPropGrid

    ''' <summary>
    ''' Interaction logic for WPFPropGrid.xaml
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    Public ReadOnly Property PropertyGrid As Microsoft.Windows.Controls.PropertyGrid.PropertyGrid
        Get
            Return prgTest
        End Get
    End Property

End Class
