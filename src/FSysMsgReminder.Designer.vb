<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FSysMsgReminder
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.dgMsg = New ISH.ISH_DataGridView()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.colSubject = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colMSG = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colCATEGORY = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colFromUser = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colStartDate = New System.Windows.Forms.DataGridViewTextBoxColumn()
        CType(Me.dgMsg, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'dgMsg
        '
        Me.dgMsg.AllowUserToAddRows = False
        Me.dgMsg.AllowUserToDeleteRows = False
        Me.dgMsg.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.dgMsg.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.dgMsg.BackgroundColor = System.Drawing.Color.White
        Me.dgMsg.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgMsg.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colSubject, Me.colMSG, Me.colCATEGORY, Me.colFromUser, Me.colStartDate})
        Me.dgMsg.Location = New System.Drawing.Point(12, 12)
        Me.dgMsg.Name = "dgMsg"
        Me.dgMsg.ReadOnly = True
        Me.dgMsg.RowHeadersVisible = False
        Me.dgMsg.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgMsg.Size = New System.Drawing.Size(760, 307)
        Me.dgMsg.TabIndex = 0
        '
        'cmdClose
        '
        Me.cmdClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdClose.Location = New System.Drawing.Point(697, 325)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(75, 23)
        Me.cmdClose.TabIndex = 1
        Me.cmdClose.Text = "Schließen"
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'colSubject
        '
        Me.colSubject.DataPropertyName = "SUBJECT"
        Me.colSubject.HeaderText = "Betreff"
        Me.colSubject.Name = "colSubject"
        Me.colSubject.Width = 150
        '
        'colMSG
        '
        Me.colMSG.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colMSG.DataPropertyName = "MSG"
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.colMSG.DefaultCellStyle = DataGridViewCellStyle1
        Me.colMSG.HeaderText = "Nachricht"
        Me.colMSG.Name = "colMSG"
        '
        'colCATEGORY
        '
        Me.colCATEGORY.DataPropertyName = "CATEGORY"
        Me.colCATEGORY.HeaderText = "Kategorie"
        Me.colCATEGORY.Name = "colCATEGORY"
        Me.colCATEGORY.Width = 90
        '
        'colFromUser
        '
        Me.colFromUser.DataPropertyName = "FromUserName"
        Me.colFromUser.HeaderText = "Von"
        Me.colFromUser.Name = "colFromUser"
        Me.colFromUser.Width = 120
        '
        'colStartDate
        '
        Me.colStartDate.DataPropertyName = "START_DATE"
        Me.colStartDate.HeaderText = "Gültig ab"
        Me.colStartDate.Name = "colStartDate"
        Me.colStartDate.Width = 130
        '
        'FSysMsgReminder
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdClose
        Me.ClientSize = New System.Drawing.Size(784, 360)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.dgMsg)
        Me.Name = "FSysMsgReminder"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Systemmeldungen"
        CType(Me.dgMsg, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents dgMsg As ISH.ISH_DataGridView
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents colSubject As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colMSG As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colCATEGORY As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colFromUser As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colStartDate As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
