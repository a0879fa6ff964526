' A modal dialog collects the data for a new document and hands it back as a Document object
' through the Document property. On load it fills the first mail box with the current user's
' address and binds the category list from the data source. Each category selection reloads the
' subcategory list for that category id. The combo and required-text checks run only while
' OK_Button_Click has set m_Validatin, so plain focus changes do not flag those fields. The date
' pickers write dd.MM.yyyy text into companion text boxes, which the Document property parses back
' into dates.
Imports System.ComponentModel
Imports ISH.PlugInLib
Imports ISH.XMLStructure

Public Class FDocAdd

    Dim m_ds As ISH.XMLStructure.ISHDataSource
    ''' <summary>
    ''' True only while ValidateChildren runs inside OK_Button_Click. The combo and text box
    ''' Validating handlers skip their checks whenever it is False.
    ''' </summary>
    Dim m_Validatin As Boolean = False


    Sub New(ByVal ds As ISHDataSource)
        InitializeComponent()
        m_ds = ds
    End Sub

    Private Sub FDocAdd_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If PlugInManager.Instance.SecurityProvider.CurrentUser IsNot Nothing Then

            txtMail1.Text = If(PlugInManager.Instance.SecurityProvider.CurrentUser.EMail, "")

            ' The reminder date can only be picked when a first mail address exists. If there is
            ' no current user, the designer state of both controls stays as it is.
            datErinnerung.Enabled = txtMail1.Text <> String.Empty
        End If

        FillCategories()
    End Sub

    Private Sub FillCategories()
        Try
            ' The combo shows CATEGORY and binds CATEGORYID as its value. A Nothing or empty table
            ' disables the combo, so the subcategory list never fills and validation on OK fails.
            Dim categories As DataTable = m_ds.RunQuery("SELECT * FROM T_DOC_CAT ORDER BY CATEGORY")
            If categories IsNot Nothing AndAlso categories.Rows.Count > 0 Then
                cmbKategories.DisplayMember = "CATEGORY"
                cmbKategories.ValueMember = "CATEGORYID"
                ' The display and value members are set before the data source, so SelectedValue
                ' holds the CATEGORYID column value rather than the row once binding selects the
                ' first category.
                cmbKategories.DataSource = categories
            Else
                cmbKategories.Enabled = False
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub FillWords(ByVal CatId As Integer)
        Try
            ' Rows for one category, ordered by word, with WID as the value. An empty result or
            ' any exception clears and disables cmbWords, so its SelectedValue is not an Integer
            ' and Combos_Validating rejects it.
            Dim words As DataTable = m_ds.RunQuery("SELECT * FROM T_DOC_WORDTOCAT WHERE CategoryID=" & CatId & " ORDER BY WORD")
            If words IsNot Nothing AndAlso words.Rows.Count > 0 Then
                cmbWords.DisplayMember = "Word"
                cmbWords.ValueMember = "WID"
                cmbWords.DataSource = words
                cmbWords.Enabled = True
            Else
                cmbWords.DataSource = Nothing
                cmbWords.Enabled = False
            End If
        Catch ex As Exception
            cmbWords.DataSource = Nothing
            cmbWords.Enabled = False
        End Try
    End Sub

    Private Sub cmbKategories_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbKategories.SelectedValueChanged
        ' Only an Integer value loads words. Any other value, such as Nothing when nothing is
        ' selected, clears and disables the subcategory list.
        If TypeOf cmbKategories.SelectedValue Is Integer Then
            FillWords(CInt(cmbKategories.SelectedValue))
        Else
            cmbWords.DataSource = Nothing
            cmbWords.Enabled = False
        End If
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        m_Validatin = True

        ' ValidateChildren raises Validating on the child controls and returns False if any
        ' handler sets e.Cancel. In that case the dialog stays open and shows the warning.
        If ValidateChildren() Then
            DialogResult = DialogResult.OK
            Close()
        Else
            MsgBox("Ein oder mehrere Eingaben wurden leider nicht korrekt ausgefüllt. Bitte vervollsträndigen Sie diese Eingaben!", MsgBoxStyle.Exclamation, "")
        End If

        ' Resetting the flag lets later focus changes pass the combos and required fields without
        ' error icons. The mail handlers ignore the flag and check on every focus change.
        m_Validatin = False
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        DialogResult = DialogResult.Cancel
        Close()
    End Sub

    Private Sub Combos_Validating(sender As Object, e As CancelEventArgs) Handles cmbKategories.Validating, cmbWords.Validating
        If m_Validatin Then
            ' Both combos share this handler, and each call checks both of them. A missing
            ' category is reported first, and the subcategory is only checked once the category is
            ' valid.
            If Not TypeOf cmbKategories.SelectedValue Is Integer Then
                SetError(cmbKategories, "Bitte wählen Sie eine Kategorie aus.")
                e.Cancel = True
            ElseIf Not TypeOf cmbWords.SelectedValue Is Integer Then
                SetError(cmbKategories, String.Empty)
                SetError(cmbWords, "Bitte wählen Sie eine Unterkategorie aus.")
                e.Cancel = True
            Else
                SetError(cmbKategories, String.Empty)
                SetError(cmbWords, String.Empty)
            End If
        End If
    End Sub

    Private Sub Textboxes_Validating(sender As Object, e As CancelEventArgs) Handles txtFile.Validating, txtName.Validating
        If m_Validatin Then
            Dim ctrl As TextBox = CType(sender, TextBox)
            If ctrl.Equals(txtFile) Then
                ' Checks the full path that cmdFileBrowse_Click stores in Tag, not the shown name.
                ' If no file was ever chosen, Tag is Nothing and File.Exists returns False.
                If IO.File.Exists(CType(txtFile.Tag, String)) Then
                    SetError(txtFile, String.Empty)
                Else
                    SetError(txtFile, "Datei konnte nicht gefunden oder gelesen werden!")
                    e.Cancel = True
                End If
            Else
                ' Only txtName reaches this branch. A text made only of spaces counts as filled.
                If ctrl.Text = String.Empty Then
                    SetError(ctrl, "Bitte ausfüllen.")
                    e.Cancel = True
                Else
                    SetError(ctrl, String.Empty)
                End If
            End If
        End If
    End Sub

    Private Sub MailValidating(ByVal sender As Object, ByVal e As CancelEventArgs) Handles txtMail2.Validating, txtMail3.Validating
        Try
            Dim ctrl As TextBox = CType(sender, TextBox)
            ' Empty boxes are accepted, so the second and third addresses are optional.
            If ctrl.Text = String.Empty Then
                SetError(ctrl, String.Empty)
            Else
                If ctrl.Text Like "?*@?*.?*" Then
                    SetError(ctrl, String.Empty)
                Else
                    SetError(ctrl, "Diese E-Mail Adresse ist nicht gültig!")
                    e.Cancel = True
                End If
            End If
        Catch ex As Exception
            e.Cancel = True
        End Try
    End Sub

    Private Sub SetError(ByVal ctrl As Control, ByVal Err As String)
        ' An empty string removes the error icon. Padding and alignment are set again on each
        ' call.
        errProv.SetError(ctrl, Err)
        errProv.SetIconPadding(ctrl, 3)
        errProv.SetIconAlignment(ctrl, ErrorIconAlignment.MiddleLeft)
    End Sub


#Region " Date Functions "
    Private Sub Dates_ValueChanged(sender As Object, e As EventArgs) Handles datVertrag.ValueChanged, datBeginn.ValueChanged, datEnde.ValueChanged, datErinnerung.ValueChanged
        Dim ctrl As Control = Nothing
        ' Maps the sending picker to its text box by control name.
        Select Case CType(sender, Control).Name
            Case datVertrag.Name
                ctrl = txtDatVertrag
            Case datBeginn.Name
                ctrl = txtDatBeginn
            Case datEnde.Name
                ctrl = txtDatEnde
            Case datErinnerung.Name
                ctrl = txtDatErinnerung
        End Select

        ' Writes the same dd.MM.yyyy format that TextDate parses with ParseExact.
        If ctrl IsNot Nothing Then ctrl.Text = CType(sender, DateTimePicker).Value.ToString("dd.MM.yyyy")
    End Sub

    Private Sub txtDatVertrag_KeyDown(sender As Object, e As KeyEventArgs) Handles txtDatBeginn.KeyDown, txtDatEnde.KeyDown, txtDatErinnerung.KeyDown, txtDatVertrag.KeyDown
        ' Delete or Backspace empties the whole box, so TextDate returns Nothing for that date.
        ' The picker's value is left unchanged.
        If e.KeyCode = Keys.Delete Or e.KeyCode = Keys.Back Then
            Dim ctrl As Control = Nothing
            Select Case CType(sender, Control).Name
                Case txtDatVertrag.Name
                    ctrl = txtDatVertrag
                Case txtDatBeginn.Name
                    ctrl = txtDatBeginn
                Case txtDatEnde.Name
                    ctrl = txtDatEnde
                Case txtDatErinnerung.Name
                    ctrl = txtDatErinnerung
            End Select

            If ctrl IsNot Nothing Then ctrl.Text = ""
        End If
    End Sub

#End Region

#Region " File Browse "
    Private Sub cmdFileBrowse_Click(sender As Object, e As EventArgs) Handles cmdFileBrowse.Click
        Dim ofd As New OpenFileDialog
        ofd.Filter = "Alle Dateien (*.*)|*.*"
        ofd.Multiselect = False
        ofd.CheckFileExists = True
        ofd.CheckPathExists = True
        ' Tag keeps the full path for validation and SourceFile, while Text shows the name without
        ' extension. Cancelling the dialog keeps the previous choice.
        If ofd.ShowDialog = Windows.Forms.DialogResult.OK Then
            txtFile.Tag = ofd.FileName
            txtFile.Text = IO.Path.GetFileNameWithoutExtension(ofd.FileName)
        End If
        ofd.Dispose()
    End Sub
#End Region


    ''' <summary>
    ''' The document the dialog describes: the chosen file (full path in txtFile.Tag), its texts,
    ''' category and subcategory, the four dates (empty boxes give Nothing) and the mail addresses
    ''' that are filled in.
    ''' </summary>
    Public ReadOnly Property Document As ISH.BLL.Documents.Document
        Get
            Dim doc As New ISH.BLL.Documents.Document
            doc.SourceFile = CType(txtFile.Tag, String)
            doc.Name = txtFile.Text
            doc.Label = txtName.Text
            doc.Tooltip = txtTooltip.Text
            doc.Description = txtBezeichnung.Text
            doc.AZ = txtAZ.Text
            ' CInt relies on the OK validation having found Integer values in both combos.
            doc.CategoryId = CInt(cmbKategories.SelectedValue)
            doc.WordId = CInt(cmbWords.SelectedValue)
            doc.DateContract = TextDate(txtDatVertrag)
            doc.DateBegin = TextDate(txtDatBeginn)
            doc.DateEnd = TextDate(txtDatEnde)
            doc.DateReminder = TextDate(txtDatErinnerung)
            ' Boxes are read in order 1 to 3. Each address is trimmed, and blank boxes are
            ' skipped.
            For Each txt As TextBox In {txtMail1, txtMail2, txtMail3}
                If txt.Text.Trim <> String.Empty Then doc.Mails.Add(txt.Text.Trim)
            Next
            Return doc
        End Get
    End Property

    ''' <summary>
    ''' An empty box gives Nothing. Any other text must match dd.MM.yyyy exactly, or ParseExact
    ''' throws a FormatException.
    ''' </summary>
    Private Shared Function TextDate(ByVal txt As TextBox) As Date?
        If txt.Text = String.Empty Then Return Nothing
        Return Date.ParseExact(txt.Text, "dd.MM.yyyy", Globalization.CultureInfo.InvariantCulture)
    End Function

End Class
