<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FDocAdd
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FDocAdd))
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtFile = New System.Windows.Forms.TextBox()
        Me.cmdFileBrowse = New System.Windows.Forms.Button()
        Me.txtBezeichnung = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtAZ = New System.Windows.Forms.TextBox()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.picEditKategories = New System.Windows.Forms.PictureBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.datVertrag = New System.Windows.Forms.DateTimePicker()
        Me.datBeginn = New System.Windows.Forms.DateTimePicker()
        Me.datEnde = New System.Windows.Forms.DateTimePicker()
        Me.datErinnerung = New System.Windows.Forms.DateTimePicker()
        Me.txtDatVertrag = New System.Windows.Forms.TextBox()
        Me.txtDatBeginn = New System.Windows.Forms.TextBox()
        Me.txtDatEnde = New System.Windows.Forms.TextBox()
        Me.txtDatErinnerung = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.cmbKategories = New System.Windows.Forms.ComboBox()
        Me.cmbWords = New System.Windows.Forms.ComboBox()
        Me.picEditWords = New System.Windows.Forms.PictureBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.txtName = New System.Windows.Forms.TextBox()
        Me.txtTooltip = New System.Windows.Forms.TextBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.txtMail1 = New System.Windows.Forms.TextBox()
        Me.txtMail2 = New System.Windows.Forms.TextBox()
        Me.txtMail3 = New System.Windows.Forms.TextBox()
        Me.components = New System.ComponentModel.Container()
        Me.errProv = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        CType(Me.picEditKategories, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picEditWords, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.errProv, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 46.49681!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 53.50319!))
        Me.TableLayoutPanel1.Controls.Add(Me.OK_Button, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(382, 497)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(157, 29)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.Location = New System.Drawing.Point(3, 3)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(66, 23)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(76, 3)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(76, 23)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "Abbrechen"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(2, 67)
        Me.Label1.Margin = New System.Windows.Forms.Padding(2, 7, 2, 2)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(35, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Datei:"
        '
        'txtFile
        '
        Me.txtFile.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtFile.BackColor = Global.ISH.ISH_Theming.Theming.CurrentTheme.InfoColor
        Me.TableLayoutPanel2.SetColumnSpan(Me.txtFile, 2)
        Me.txtFile.Location = New System.Drawing.Point(111, 63)
        Me.txtFile.Name = "txtFile"
        Me.txtFile.ReadOnly = True
        Me.txtFile.Size = New System.Drawing.Size(231, 20)
        Me.txtFile.TabIndex = 2
        '
        'cmdFileBrowse
        '
        Me.cmdFileBrowse.Location = New System.Drawing.Point(346, 61)
        Me.cmdFileBrowse.Margin = New System.Windows.Forms.Padding(1)
        Me.cmdFileBrowse.Name = "cmdFileBrowse"
        Me.cmdFileBrowse.Size = New System.Drawing.Size(30, 22)
        Me.cmdFileBrowse.TabIndex = 3
        Me.cmdFileBrowse.Text = "..."
        Me.cmdFileBrowse.UseVisualStyleBackColor = True
        '
        'txtBezeichnung
        '
        Me.txtBezeichnung.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel2.SetColumnSpan(Me.txtBezeichnung, 3)
        Me.txtBezeichnung.Location = New System.Drawing.Point(111, 138)
        Me.txtBezeichnung.Multiline = True
        Me.txtBezeichnung.Name = "txtBezeichnung"
        Me.TableLayoutPanel2.SetRowSpan(Me.txtBezeichnung, 2)
        Me.txtBezeichnung.Size = New System.Drawing.Size(416, 44)
        Me.txtBezeichnung.TabIndex = 5
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(2, 142)
        Me.Label2.Margin = New System.Windows.Forms.Padding(2, 7, 2, 2)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(75, 13)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "Beschreibung:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(2, 192)
        Me.Label3.Margin = New System.Windows.Forms.Padding(2, 7, 2, 2)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(75, 13)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "Aktenzeichen:"
        '
        'txtAZ
        '
        Me.txtAZ.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel2.SetColumnSpan(Me.txtAZ, 2)
        Me.txtAZ.Location = New System.Drawing.Point(111, 188)
        Me.txtAZ.Name = "txtAZ"
        Me.txtAZ.Size = New System.Drawing.Size(231, 20)
        Me.txtAZ.TabIndex = 6
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel2.ColumnCount = 4
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 108.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 209.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 28.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 185.0!))
        Me.TableLayoutPanel2.Controls.Add(Me.picEditKategories, 2, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.Label1, 0, 3)
        Me.TableLayoutPanel2.Controls.Add(Me.Label3, 0, 8)
        Me.TableLayoutPanel2.Controls.Add(Me.txtAZ, 1, 8)
        Me.TableLayoutPanel2.Controls.Add(Me.txtFile, 1, 3)
        Me.TableLayoutPanel2.Controls.Add(Me.txtBezeichnung, 1, 6)
        Me.TableLayoutPanel2.Controls.Add(Me.Label2, 0, 6)
        Me.TableLayoutPanel2.Controls.Add(Me.cmdFileBrowse, 3, 3)
        Me.TableLayoutPanel2.Controls.Add(Me.Label4, 0, 10)
        Me.TableLayoutPanel2.Controls.Add(Me.Label5, 0, 11)
        Me.TableLayoutPanel2.Controls.Add(Me.Label6, 0, 12)
        Me.TableLayoutPanel2.Controls.Add(Me.Label7, 0, 13)
        Me.TableLayoutPanel2.Controls.Add(Me.datVertrag, 2, 10)
        Me.TableLayoutPanel2.Controls.Add(Me.datBeginn, 2, 11)
        Me.TableLayoutPanel2.Controls.Add(Me.datEnde, 2, 12)
        Me.TableLayoutPanel2.Controls.Add(Me.datErinnerung, 2, 13)
        Me.TableLayoutPanel2.Controls.Add(Me.txtDatVertrag, 1, 10)
        Me.TableLayoutPanel2.Controls.Add(Me.txtDatBeginn, 1, 11)
        Me.TableLayoutPanel2.Controls.Add(Me.txtDatEnde, 1, 12)
        Me.TableLayoutPanel2.Controls.Add(Me.txtDatErinnerung, 1, 13)
        Me.TableLayoutPanel2.Controls.Add(Me.Label8, 0, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.Label9, 0, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.cmbKategories, 1, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.cmbWords, 1, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.picEditWords, 2, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.Label10, 0, 4)
        Me.TableLayoutPanel2.Controls.Add(Me.Label11, 0, 5)
        Me.TableLayoutPanel2.Controls.Add(Me.txtName, 1, 4)
        Me.TableLayoutPanel2.Controls.Add(Me.txtTooltip, 1, 5)
        Me.TableLayoutPanel2.Controls.Add(Me.Panel1, 0, 2)
        Me.TableLayoutPanel2.Controls.Add(Me.Panel2, 0, 9)
        Me.TableLayoutPanel2.Controls.Add(Me.Label13, 0, 15)
        Me.TableLayoutPanel2.Controls.Add(Me.Label14, 0, 16)
        Me.TableLayoutPanel2.Controls.Add(Me.Label15, 0, 17)
        Me.TableLayoutPanel2.Controls.Add(Me.Panel4, 0, 14)
        Me.TableLayoutPanel2.Controls.Add(Me.txtMail1, 1, 15)
        Me.TableLayoutPanel2.Controls.Add(Me.txtMail2, 1, 16)
        Me.TableLayoutPanel2.Controls.Add(Me.txtMail3, 1, 17)
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(12, 78)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 19
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(530, 418)
        Me.TableLayoutPanel2.TabIndex = 0
        '
        'picEditKategories
        '
        Me.TableLayoutPanel2.SetColumnSpan(Me.picEditKategories, 2)
        Me.picEditKategories.Image = CType(resources.GetObject("picEditKategories.Image"), System.Drawing.Image)
        Me.picEditKategories.Location = New System.Drawing.Point(320, 3)
        Me.picEditKategories.Name = "picEditKategories"
        Me.picEditKategories.Size = New System.Drawing.Size(38, 19)
        Me.picEditKategories.TabIndex = 21
        Me.picEditKategories.TabStop = False
        Me.picEditKategories.Visible = False
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(2, 227)
        Me.Label4.Margin = New System.Windows.Forms.Padding(2, 7, 2, 2)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(78, 13)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "Datum Vertrag:"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(2, 252)
        Me.Label5.Margin = New System.Windows.Forms.Padding(2, 7, 2, 2)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(77, 13)
        Me.Label5.TabIndex = 6
        Me.Label5.Text = "Datum Beginn:"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(2, 277)
        Me.Label6.Margin = New System.Windows.Forms.Padding(2, 7, 2, 2)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(69, 13)
        Me.Label6.TabIndex = 6
        Me.Label6.Text = "Datum Ende:"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(2, 302)
        Me.Label7.Margin = New System.Windows.Forms.Padding(2, 7, 2, 2)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(95, 13)
        Me.Label7.TabIndex = 6
        Me.Label7.Text = "Datum Erinnerung:"
        '
        'datVertrag
        '
        Me.datVertrag.Location = New System.Drawing.Point(318, 223)
        Me.datVertrag.Margin = New System.Windows.Forms.Padding(1, 3, 3, 3)
        Me.datVertrag.Name = "datVertrag"
        Me.datVertrag.Size = New System.Drawing.Size(22, 20)
        Me.datVertrag.TabIndex = 8
        '
        'datBeginn
        '
        Me.datBeginn.Location = New System.Drawing.Point(318, 248)
        Me.datBeginn.Margin = New System.Windows.Forms.Padding(1, 3, 3, 3)
        Me.datBeginn.Name = "datBeginn"
        Me.datBeginn.Size = New System.Drawing.Size(22, 20)
        Me.datBeginn.TabIndex = 10
        '
        'datEnde
        '
        Me.datEnde.Location = New System.Drawing.Point(318, 273)
        Me.datEnde.Margin = New System.Windows.Forms.Padding(1, 3, 3, 3)
        Me.datEnde.Name = "datEnde"
        Me.datEnde.Size = New System.Drawing.Size(22, 20)
        Me.datEnde.TabIndex = 12
        '
        'datErinnerung
        '
        Me.datErinnerung.Location = New System.Drawing.Point(318, 298)
        Me.datErinnerung.Margin = New System.Windows.Forms.Padding(1, 3, 3, 3)
        Me.datErinnerung.Name = "datErinnerung"
        Me.datErinnerung.Size = New System.Drawing.Size(22, 20)
        Me.datErinnerung.TabIndex = 14
        '
        'txtDatVertrag
        '
        Me.txtDatVertrag.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtDatVertrag.BackColor = Global.ISH.ISH_Theming.Theming.CurrentTheme.InfoColor
        Me.txtDatVertrag.Location = New System.Drawing.Point(111, 223)
        Me.txtDatVertrag.Margin = New System.Windows.Forms.Padding(3, 3, 0, 3)
        Me.txtDatVertrag.Name = "txtDatVertrag"
        Me.txtDatVertrag.ReadOnly = True
        Me.txtDatVertrag.Size = New System.Drawing.Size(206, 20)
        Me.txtDatVertrag.TabIndex = 7
        '
        'txtDatBeginn
        '
        Me.txtDatBeginn.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtDatBeginn.BackColor = Global.ISH.ISH_Theming.Theming.CurrentTheme.InfoColor
        Me.txtDatBeginn.Location = New System.Drawing.Point(111, 248)
        Me.txtDatBeginn.Margin = New System.Windows.Forms.Padding(3, 3, 0, 3)
        Me.txtDatBeginn.Name = "txtDatBeginn"
        Me.txtDatBeginn.ReadOnly = True
        Me.txtDatBeginn.Size = New System.Drawing.Size(206, 20)
        Me.txtDatBeginn.TabIndex = 9
        '
        'txtDatEnde
        '
        Me.txtDatEnde.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtDatEnde.BackColor = Global.ISH.ISH_Theming.Theming.CurrentTheme.InfoColor
        Me.txtDatEnde.Location = New System.Drawing.Point(111, 273)
        Me.txtDatEnde.Margin = New System.Windows.Forms.Padding(3, 3, 0, 3)
        Me.txtDatEnde.Name = "txtDatEnde"
        Me.txtDatEnde.ReadOnly = True
        Me.txtDatEnde.Size = New System.Drawing.Size(206, 20)
        Me.txtDatEnde.TabIndex = 11
        '
        'txtDatErinnerung
        '
        Me.txtDatErinnerung.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtDatErinnerung.BackColor = Global.ISH.ISH_Theming.Theming.CurrentTheme.InfoColor
        Me.txtDatErinnerung.Location = New System.Drawing.Point(111, 298)
        Me.txtDatErinnerung.Margin = New System.Windows.Forms.Padding(3, 3, 0, 3)
        Me.txtDatErinnerung.Name = "txtDatErinnerung"
        Me.txtDatErinnerung.ReadOnly = True
        Me.txtDatErinnerung.Size = New System.Drawing.Size(206, 20)
        Me.txtDatErinnerung.TabIndex = 13
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(2, 7)
        Me.Label8.Margin = New System.Windows.Forms.Padding(2, 7, 2, 2)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(55, 13)
        Me.Label8.TabIndex = 1
        Me.Label8.Text = "Kategorie:"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(2, 32)
        Me.Label9.Margin = New System.Windows.Forms.Padding(2, 7, 2, 2)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(80, 13)
        Me.Label9.TabIndex = 1
        Me.Label9.Text = "Unterkategorie:"
        '
        'cmbKategories
        '
        Me.cmbKategories.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbKategories.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbKategories.FormattingEnabled = True
        Me.cmbKategories.Location = New System.Drawing.Point(111, 3)
        Me.cmbKategories.MaxDropDownItems = 16
        Me.cmbKategories.Name = "cmbKategories"
        Me.cmbKategories.Size = New System.Drawing.Size(203, 21)
        Me.cmbKategories.TabIndex = 0
        '
        'cmbWords
        '
        Me.cmbWords.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbWords.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbWords.FormattingEnabled = True
        Me.cmbWords.Location = New System.Drawing.Point(111, 28)
        Me.cmbWords.MaxDropDownItems = 16
        Me.cmbWords.Name = "cmbWords"
        Me.cmbWords.Size = New System.Drawing.Size(203, 21)
        Me.cmbWords.TabIndex = 1
        '
        'picEditWords
        '
        Me.TableLayoutPanel2.SetColumnSpan(Me.picEditWords, 2)
        Me.picEditWords.Image = CType(resources.GetObject("picEditWords.Image"), System.Drawing.Image)
        Me.picEditWords.Location = New System.Drawing.Point(320, 28)
        Me.picEditWords.Name = "picEditWords"
        Me.picEditWords.Size = New System.Drawing.Size(38, 19)
        Me.picEditWords.TabIndex = 21
        Me.picEditWords.TabStop = False
        Me.picEditWords.Visible = False
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(2, 92)
        Me.Label10.Margin = New System.Windows.Forms.Padding(2, 7, 2, 2)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(72, 13)
        Me.Label10.TabIndex = 1
        Me.Label10.Text = "Bezeichnung:"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(2, 117)
        Me.Label11.Margin = New System.Windows.Forms.Padding(2, 7, 2, 2)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(48, 13)
        Me.Label11.TabIndex = 1
        Me.Label11.Text = "Kurzinfo:"
        '
        'txtName
        '
        Me.txtName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel2.SetColumnSpan(Me.txtName, 3)
        Me.txtName.Location = New System.Drawing.Point(111, 88)
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(416, 20)
        Me.txtName.TabIndex = 3
        '
        'txtTooltip
        '
        Me.txtTooltip.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel2.SetColumnSpan(Me.txtTooltip, 3)
        Me.txtTooltip.Location = New System.Drawing.Point(111, 113)
        Me.txtTooltip.Name = "txtTooltip"
        Me.txtTooltip.Size = New System.Drawing.Size(416, 20)
        Me.txtTooltip.TabIndex = 4
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.BackColor = Global.ISH.ISH_Theming.Theming.CurrentTheme.AccentColor
        Me.TableLayoutPanel2.SetColumnSpan(Me.Panel1, 4)
        Me.Panel1.Location = New System.Drawing.Point(3, 53)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(524, 3)
        Me.Panel1.TabIndex = 22
        '
        'Panel2
        '
        Me.Panel2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel2.BackColor = Global.ISH.ISH_Theming.Theming.CurrentTheme.AccentColor
        Me.TableLayoutPanel2.SetColumnSpan(Me.Panel2, 4)
        Me.Panel2.Location = New System.Drawing.Point(3, 213)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(524, 3)
        Me.Panel2.TabIndex = 22
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(2, 337)
        Me.Label13.Margin = New System.Windows.Forms.Padding(2, 7, 2, 2)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(48, 13)
        Me.Label13.TabIndex = 6
        Me.Label13.Text = "E-Mail 1:"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(2, 362)
        Me.Label14.Margin = New System.Windows.Forms.Padding(2, 7, 2, 2)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(48, 13)
        Me.Label14.TabIndex = 6
        Me.Label14.Text = "E-Mail 2:"
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(2, 387)
        Me.Label15.Margin = New System.Windows.Forms.Padding(2, 7, 2, 2)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(48, 13)
        Me.Label15.TabIndex = 6
        Me.Label15.Text = "E-Mail 3:"
        '
        'Panel4
        '
        Me.Panel4.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel4.BackColor = Global.ISH.ISH_Theming.Theming.CurrentTheme.AccentColor
        Me.TableLayoutPanel2.SetColumnSpan(Me.Panel4, 4)
        Me.Panel4.Location = New System.Drawing.Point(3, 323)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(524, 3)
        Me.Panel4.TabIndex = 22
        '
        'txtMail1
        '
        Me.txtMail1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtMail1.BackColor = Global.ISH.ISH_Theming.Theming.CurrentTheme.InfoColor
        Me.TableLayoutPanel2.SetColumnSpan(Me.txtMail1, 2)
        Me.txtMail1.Location = New System.Drawing.Point(111, 333)
        Me.txtMail1.Name = "txtMail1"
        Me.txtMail1.ReadOnly = True
        Me.txtMail1.Size = New System.Drawing.Size(231, 20)
        Me.txtMail1.TabIndex = 6
        '
        'txtMail2
        '
        Me.txtMail2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel2.SetColumnSpan(Me.txtMail2, 2)
        Me.txtMail2.Location = New System.Drawing.Point(111, 358)
        Me.txtMail2.Name = "txtMail2"
        Me.txtMail2.Size = New System.Drawing.Size(231, 20)
        Me.txtMail2.TabIndex = 6
        '
        'txtMail3
        '
        Me.txtMail3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel2.SetColumnSpan(Me.txtMail3, 2)
        Me.txtMail3.Location = New System.Drawing.Point(111, 383)
        Me.txtMail3.Name = "txtMail3"
        Me.txtMail3.Size = New System.Drawing.Size(231, 20)
        Me.txtMail3.TabIndex = 6
        '
        'errProv
        '
        Me.errProv.BlinkStyle = System.Windows.Forms.ErrorBlinkStyle.NeverBlink
        Me.errProv.ContainerControl = Me
        '
        'PictureBox1
        '
        Me.PictureBox1.BackColor = System.Drawing.Color.White
        Me.PictureBox1.Dock = System.Windows.Forms.DockStyle.Top
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(0, 0)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(551, 70)
        Me.PictureBox1.TabIndex = 9
        Me.PictureBox1.TabStop = False
        '
        'Panel3
        '
        Me.Panel3.BackColor = Global.ISH.ISH_Theming.Theming.CurrentTheme.AccentColor
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel3.Location = New System.Drawing.Point(0, 70)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(551, 3)
        Me.Panel3.TabIndex = 10
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.BackColor = System.Drawing.Color.White
        Me.Label12.Font = New System.Drawing.Font("Arial", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(311, 25)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(239, 22)
        Me.Label12.TabIndex = 11
        Me.Label12.Text = "Verknüpfung hinzufügen"
        '
        'FDocAdd
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(551, 538)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.TableLayoutPanel2)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FDocAdd"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Verknüpfung hinzufügen..."
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.TableLayoutPanel2.PerformLayout()
        CType(Me.picEditKategories, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picEditWords, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.errProv, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtFile As System.Windows.Forms.TextBox
    Friend WithEvents cmdFileBrowse As System.Windows.Forms.Button
    Friend WithEvents txtBezeichnung As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtAZ As System.Windows.Forms.TextBox
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents datVertrag As System.Windows.Forms.DateTimePicker
    Friend WithEvents datBeginn As System.Windows.Forms.DateTimePicker
    Friend WithEvents datEnde As System.Windows.Forms.DateTimePicker
    Friend WithEvents datErinnerung As System.Windows.Forms.DateTimePicker
    Friend WithEvents txtDatVertrag As System.Windows.Forms.TextBox
    Friend WithEvents txtDatBeginn As System.Windows.Forms.TextBox
    Friend WithEvents txtDatEnde As System.Windows.Forms.TextBox
    Friend WithEvents txtDatErinnerung As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents cmbKategories As System.Windows.Forms.ComboBox
    Friend WithEvents cmbWords As System.Windows.Forms.ComboBox
    Friend WithEvents picEditKategories As System.Windows.Forms.PictureBox
    Friend WithEvents picEditWords As System.Windows.Forms.PictureBox
    Friend WithEvents errProv As System.Windows.Forms.ErrorProvider
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents txtName As System.Windows.Forms.TextBox
    Friend WithEvents txtTooltip As System.Windows.Forms.TextBox
    Friend WithEvents Panel1 As Panel
    Friend WithEvents Panel2 As Panel
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents txtMail1 As System.Windows.Forms.TextBox
    Friend WithEvents txtMail2 As System.Windows.Forms.TextBox
    Friend WithEvents txtMail3 As System.Windows.Forms.TextBox
End Class
