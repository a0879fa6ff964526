<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FReportDesigner
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FReportDesigner))
        Me.UcReportDesigner1 = New GarlaRen.ucReportDesigner()
        Me.SuspendLayout()
        '
        'UcReportDesigner1
        '
        Me.UcReportDesigner1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UcReportDesigner1.Location = New System.Drawing.Point(0, 0)
        Me.UcReportDesigner1.Name = "UcReportDesigner1"
        Me.UcReportDesigner1.Size = New System.Drawing.Size(800, 450)
        Me.UcReportDesigner1.TabIndex = 0
        '
        'FReportDesigner
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(800, 450)
        Me.Controls.Add(Me.UcReportDesigner1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "FReportDesigner"
        Me.Text = "Reportdesigner"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents UcReportDesigner1 As GarlaRen.ucReportDesigner
End Class
