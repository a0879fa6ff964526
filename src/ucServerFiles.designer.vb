<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucServerFiles
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucServerFiles))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.splSDocs = New System.Windows.Forms.SplitContainer()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.lstItems = New ISH.ISH_ListView()
        Me.imgPreview = New System.Windows.Forms.PictureBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cmbRange = New System.Windows.Forms.ComboBox()
        Me.FlowLayoutPanel2 = New System.Windows.Forms.FlowLayoutPanel()
        Me.cmdDelete = New System.Windows.Forms.Button()
        Me.cmdAddLink = New System.Windows.Forms.Button()
        Me.prgItem = New ISH.PropertyGridEx.PropertyGridEx()
        Me.Label3 = New System.Windows.Forms.Label()
        CType(Me.splSDocs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.splSDocs.Panel1.SuspendLayout()
        Me.splSDocs.Panel2.SuspendLayout()
        Me.splSDocs.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.imgPreview, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.FlowLayoutPanel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(3, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(171, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Dateiverknüpfungen (Server)"
        '
        'splSDocs
        '
        Me.splSDocs.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.splSDocs.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
        Me.splSDocs.Location = New System.Drawing.Point(6, 36)
        Me.splSDocs.Name = "splSDocs"
        Me.splSDocs.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'splSDocs.Panel1
        '
        Me.splSDocs.Panel1.Controls.Add(Me.TableLayoutPanel1)
        '
        'splSDocs.Panel2
        '
        Me.splSDocs.Panel2.Controls.Add(Me.prgItem)
        Me.splSDocs.Panel2.Controls.Add(Me.Label3)
        Me.splSDocs.Size = New System.Drawing.Size(408, 799)
        Me.splSDocs.SplitterDistance = 452
        Me.splSDocs.TabIndex = 2
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 110.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.Label2, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.cmbRange, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.imgPreview, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.lstItems, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.FlowLayoutPanel2, 0, 3)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 4
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 250.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 29.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(408, 452)
        Me.TableLayoutPanel1.TabIndex = 5
        '
        'lstItems
        '
        Me.lstItems.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.SetColumnSpan(Me.lstItems, 2)
        Me.lstItems.HideSelection = False
        Me.lstItems.Location = New System.Drawing.Point(3, 33)
        Me.lstItems.MultiSelect = False
        Me.lstItems.Name = "lstItems"
        Me.lstItems.ShowItemToolTips = True
        Me.lstItems.Size = New System.Drawing.Size(402, 137)
        Me.lstItems.TabIndex = 0
        Me.lstItems.UseCompatibleStateImageBehavior = False
        Me.lstItems.View = System.Windows.Forms.View.SmallIcon
        '
        'imgPreview
        '
        Me.imgPreview.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.SetColumnSpan(Me.imgPreview, 2)
        Me.imgPreview.Location = New System.Drawing.Point(3, 176)
        Me.imgPreview.Name = "imgPreview"
        Me.imgPreview.Size = New System.Drawing.Size(402, 244)
        Me.imgPreview.TabIndex = 4
        Me.imgPreview.TabStop = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(3, 7)
        Me.Label2.Margin = New System.Windows.Forms.Padding(3, 7, 3, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(88, 13)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Aktuelle Auswahl"
        '
        'cmbRange
        '
        Me.cmbRange.Anchor = ((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right)
        Me.cmbRange.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbRange.FormattingEnabled = True
        Me.cmbRange.Location = New System.Drawing.Point(113, 3)
        Me.cmbRange.Name = "cmbRange"
        Me.cmbRange.Size = New System.Drawing.Size(292, 21)
        Me.cmbRange.TabIndex = 2
        '
        'FlowLayoutPanel2
        '
        Me.FlowLayoutPanel2.Anchor = ((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right)
        Me.TableLayoutPanel1.SetColumnSpan(Me.FlowLayoutPanel2, 2)
        Me.FlowLayoutPanel2.Controls.Add(Me.cmdDelete)
        Me.FlowLayoutPanel2.Controls.Add(Me.cmdAddLink)
        Me.FlowLayoutPanel2.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.FlowLayoutPanel2.Location = New System.Drawing.Point(0, 423)
        Me.FlowLayoutPanel2.Margin = New System.Windows.Forms.Padding(0)
        Me.FlowLayoutPanel2.Name = "FlowLayoutPanel2"
        Me.FlowLayoutPanel2.Size = New System.Drawing.Size(408, 29)
        Me.FlowLayoutPanel2.TabIndex = 6
        '
        'cmdDelete
        '
        Me.cmdDelete.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdDelete.Enabled = False
        Me.cmdDelete.Image = CType(resources.GetObject("cmdDelete.Image"), System.Drawing.Image)
        Me.cmdDelete.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdDelete.Location = New System.Drawing.Point(334, 3)
        Me.cmdDelete.Name = "cmdDelete"
        Me.cmdDelete.Size = New System.Drawing.Size(71, 23)
        Me.cmdDelete.TabIndex = 3
        Me.cmdDelete.Text = "Löschen"
        Me.cmdDelete.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdDelete.UseVisualStyleBackColor = True
        '
        'cmdAddLink
        '
        Me.cmdAddLink.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdAddLink.Location = New System.Drawing.Point(253, 3)
        Me.cmdAddLink.Name = "cmdAddLink"
        Me.cmdAddLink.Size = New System.Drawing.Size(75, 23)
        Me.cmdAddLink.TabIndex = 3
        Me.cmdAddLink.Text = "Anlegen..."
        Me.cmdAddLink.UseVisualStyleBackColor = True
        '
        'prgItem
        '
        Me.prgItem.AllowDrop = True
        Me.prgItem.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.prgItem.BackColor = System.Drawing.SystemColors.Control
        Me.prgItem.CategoryForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(1, Byte), Integer))
        Me.prgItem.DisabledItemForeColor = System.Drawing.Color.FromArgb(CType(CType(127, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(1, Byte), Integer))
        Me.prgItem.DocCommentDescription.AutoEllipsis = True
        Me.prgItem.DocCommentDescription.Cursor = System.Windows.Forms.Cursors.Default
        Me.prgItem.DocCommentDescription.Location = New System.Drawing.Point(3, 18)
        Me.prgItem.DocCommentDescription.Name = ""
        Me.prgItem.DocCommentDescription.Size = New System.Drawing.Size(390, 37)
        Me.prgItem.DocCommentDescription.TabIndex = 1
        Me.prgItem.DocCommentImage = Nothing
        Me.prgItem.DocCommentTitle.Cursor = System.Windows.Forms.Cursors.Default
        Me.prgItem.DocCommentTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.prgItem.DocCommentTitle.Location = New System.Drawing.Point(3, 3)
        Me.prgItem.DocCommentTitle.Name = ""
        Me.prgItem.DocCommentTitle.Size = New System.Drawing.Size(390, 15)
        Me.prgItem.DocCommentTitle.TabIndex = 0
        Me.prgItem.DocCommentTitle.UseMnemonic = False
        Me.prgItem.Location = New System.Drawing.Point(0, 16)
        Me.prgItem.Name = "prgItem"
        Me.prgItem.PropertySort = System.Windows.Forms.PropertySort.Categorized
        Me.prgItem.Size = New System.Drawing.Size(396, 427)
        Me.prgItem.TabIndex = 2
        Me.prgItem.ToolbarVisible = False
        Me.prgItem.ToolStrip.AccessibleName = "ToolBar"
        Me.prgItem.ToolStrip.AccessibleRole = System.Windows.Forms.AccessibleRole.ToolBar
        Me.prgItem.ToolStrip.AllowMerge = False
        Me.prgItem.ToolStrip.AutoSize = False
        Me.prgItem.ToolStrip.BackColor = System.Drawing.SystemColors.Control
        Me.prgItem.ToolStrip.CanOverflow = False
        Me.prgItem.ToolStrip.Dock = System.Windows.Forms.DockStyle.None
        Me.prgItem.ToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.prgItem.ToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.prgItem.ToolStrip.Name = ""
        Me.prgItem.ToolStrip.Padding = New System.Windows.Forms.Padding(2, 0, 1, 0)
        Me.prgItem.ToolStrip.TabIndex = 1
        Me.prgItem.ToolStrip.TabStop = True
        Me.prgItem.ToolStrip.Text = "PropertyGridToolBar"
        Me.prgItem.ToolStrip.Visible = False
        Me.prgItem.ViewForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(1, Byte), Integer))
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(3, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(75, 13)
        Me.Label3.TabIndex = 1
        Me.Label3.Text = "Eigenschaften"
        '
        'ucServerFiles
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.splSDocs)
        Me.Controls.Add(Me.Label1)
        Me.Name = "ucServerFiles"
        Me.Size = New System.Drawing.Size(417, 838)
        Me.splSDocs.Panel1.ResumeLayout(False)
        Me.splSDocs.Panel2.ResumeLayout(False)
        Me.splSDocs.Panel2.PerformLayout()
        CType(Me.splSDocs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.splSDocs.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        CType(Me.imgPreview, System.ComponentModel.ISupportInitialize).EndInit()
        Me.FlowLayoutPanel2.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents splSDocs As System.Windows.Forms.SplitContainer
    Friend WithEvents cmbRange As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lstItems As System.Windows.Forms.ListView
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cmdAddLink As System.Windows.Forms.Button
    Friend WithEvents cmdDelete As System.Windows.Forms.Button
    Friend WithEvents prgItem As ISH.PropertyGridEx.PropertyGridEx
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents imgPreview As System.Windows.Forms.PictureBox
    Friend WithEvents FlowLayoutPanel2 As System.Windows.Forms.FlowLayoutPanel
End Class
