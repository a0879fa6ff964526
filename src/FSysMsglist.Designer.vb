<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FSysMsgList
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
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.colFROM_USER = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colSubject = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colMSG = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colCATEGORY = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colStartDate = New ISH.CalendarColumn()
        Me.colUsers = New System.Windows.Forms.DataGridViewButtonColumn()
        Me.colGroups = New System.Windows.Forms.DataGridViewButtonColumn()
        Me.colDOXGroups = New System.Windows.Forms.DataGridViewButtonColumn()
        Me.colDeleted = New ISH.DataGridViewFixedCheckBoxColumn()
        Me.colFill = New System.Windows.Forms.DataGridViewTextBoxColumn()
        CType(Me.dgMsg, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'dgMsg
        '
        Me.dgMsg.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.dgMsg.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.dgMsg.BackgroundColor = System.Drawing.Color.White
        Me.dgMsg.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgMsg.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colFROM_USER, Me.colSubject, Me.colMSG, Me.colCATEGORY, Me.colStartDate, Me.colUsers, Me.colGroups, Me.colDOXGroups, Me.colDeleted, Me.colFill})
        Me.dgMsg.Location = New System.Drawing.Point(12, 12)
        Me.dgMsg.Name = "dgMsg"
        Me.dgMsg.Size = New System.Drawing.Size(963, 381)
        Me.dgMsg.TabIndex = 0
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.Location = New System.Drawing.Point(819, 399)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 23)
        Me.cmdOK.TabIndex = 1
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.Location = New System.Drawing.Point(900, 399)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 2
        Me.cmdCancel.Text = "Abbrechen"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'colFROM_USER
        '
        Me.colFROM_USER.DataPropertyName = "FROM_USER"
        Me.colFROM_USER.HeaderText = "Ersteller"
        Me.colFROM_USER.Name = "colFROM_USER"
        Me.colFROM_USER.ReadOnly = True
        Me.colFROM_USER.Visible = False
        '
        'colSubject
        '
        Me.colSubject.DataPropertyName = "SUBJECT"
        Me.colSubject.HeaderText = "Betreff"
        Me.colSubject.Name = "colSubject"
        Me.colSubject.Width = 180
        '
        'colMSG
        '
        Me.colMSG.DataPropertyName = "MSG"
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.colMSG.DefaultCellStyle = DataGridViewCellStyle1
        Me.colMSG.HeaderText = "Nachricht"
        Me.colMSG.Name = "colMSG"
        Me.colMSG.Width = 250
        '
        'colCATEGORY
        '
        Me.colCATEGORY.DataPropertyName = "CATEGORY"
        Me.colCATEGORY.HeaderText = "Kategorie"
        Me.colCATEGORY.Name = "colCATEGORY"
        '
        'colStartDate
        '
        Me.colStartDate.DataPropertyName = "START_DATE"
        Me.colStartDate.EditOnEnter = False
        Me.colStartDate.HeaderText = "Gültig ab"
        Me.colStartDate.Name = "colStartDate"
        Me.colStartDate.Width = 65
        '
        'colUsers
        '
        Me.colUsers.HeaderText = "Benutzerzuw."
        Me.colUsers.Name = "colUsers"
        Me.colUsers.Text = "Zuweisen"
        Me.colUsers.UseColumnTextForButtonValue = True
        Me.colUsers.Width = 80
        '
        'colGroups
        '
        Me.colGroups.HeaderText = "Gruppenzuw."
        Me.colGroups.Name = "colGroups"
        Me.colGroups.Text = "Zuweisen"
        Me.colGroups.UseColumnTextForButtonValue = True
        Me.colGroups.Width = 80
        '
        'colDOXGroups
        '
        Me.colDOXGroups.HeaderText = "Gruppenzuw. DOX"
        Me.colDOXGroups.Name = "colDOXGroups"
        Me.colDOXGroups.Text = "Zuweisen"
        Me.colDOXGroups.UseColumnTextForButtonValue = True
        Me.colDOXGroups.Width = 105
        '
        'colDeleted
        '
        Me.colDeleted.DataPropertyName = "STATE"
        Me.colDeleted.HeaderText = "Gelöscht"
        Me.colDeleted.Name = "colDeleted"
        Me.colDeleted.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.colDeleted.Width = 55
        '
        'colFill
        '
        Me.colFill.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colFill.HeaderText = ""
        Me.colFill.Name = "colFill"
        Me.colFill.ReadOnly = True
        '
        'FSysMsgList
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(987, 434)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.dgMsg)
        Me.Name = "FSysMsgList"
        Me.Text = "Systemmeldungen"
        CType(Me.dgMsg, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents dgMsg As ISH.ISH_DataGridView
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents colFROM_USER As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colSubject As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colMSG As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colCATEGORY As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colStartDate As ISH.CalendarColumn
    Friend WithEvents colUsers As System.Windows.Forms.DataGridViewButtonColumn
    Friend WithEvents colGroups As System.Windows.Forms.DataGridViewButtonColumn
    Friend WithEvents colDOXGroups As System.Windows.Forms.DataGridViewButtonColumn
    Friend WithEvents colDeleted As ISH.DataGridViewFixedCheckBoxColumn
    Friend WithEvents colFill As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
