' Stand-in for the host framework's document services (ISH.BLL.Documents, DocServerLib and the
' appointment layer), which are not to be had. Documents are files copied into the document
' folder named by the setting RKVView.Documents.DocumentFolder and recorded in ixDoc and
' T_DOC_EXT; image data may sit in t_doc_bin; appointments live in rkvview.t_termine. Documents
' open with the program the setting RKVView.Documents.OpenWith names, else with the system's.
Imports System.Data.Common
Imports ISH.XMLStructure

Namespace ISH.BLL.Documents

    ''' <summary>A document to be added: its file, texts, category, dates and mail addresses.</summary>
    Public Class Document
        Public Property ID As Integer
        Public Property SourceFile As String
        Public Property DestFile As String
        Public Property Name As String
        Public Property Label As String
        Public Property Tooltip As String
        Public Property Description As String
        Public Property AZ As String
        Public Property CategoryId As Integer
        Public Property WordId As Integer
        Public Property DateContract As Date?
        Public Property DateBegin As Date?
        Public Property DateEnd As Date?
        Public Property DateReminder As Date?
        Public Property Mails As New List(Of String)
        Public Property KeyType As DocumentHelper.DocumentKeyType
        Public Property Key As String
    End Class

    Public Class DocumentHelper
        Public Enum DocumentKeyType
            RKV
            Project
        End Enum

        ''' <summary>A date as T_DOC_EXT keeps it: dd.MM.yyyy, or empty text as the panel writes it (its edit reads the dates as text).</summary>
        Private Shared Function DateText(ByVal d As Date?) As String
            Return If(d.HasValue, d.Value.ToString("dd.MM.yyyy"), "")
        End Function

        ''' <summary>
        ''' Copies the document's file into the document folder and records it in ixDoc and
        ''' T_DOC_EXT; with a reminder date it also makes the link's reminder appointment (area
        ''' "Allgemeine Dokumente", kind "Dokumente", where an edit of the link finds it) for the
        ''' document's mail addresses. Returns the new ixDoc id.
        ''' </summary>
        Public Shared Function AddDocument(ByVal doc As Document, ByVal ds As ISHDataSource, ByVal manager As ISH.PlugInLib.PlugInManager, ByVal userId As Integer) As Integer
            Dim folder As String = PropertyService.Get("RKVView.Documents.DocumentFolder", IO.Path.Combine(IO.Path.GetTempPath(), "RKVView", "Documents"))
            IO.Directory.CreateDirectory(folder)
            doc.DestFile = IO.Path.Combine(folder, IO.Path.GetFileName(doc.SourceFile))
            If IO.Path.GetFullPath(doc.SourceFile) <> IO.Path.GetFullPath(doc.DestFile) Then IO.File.Copy(doc.SourceFile, doc.DestFile, True)
            Dim cat As Object = ds.GetValue("SELECT Category FROM T_DOC_CAT WHERE CategoryId=" & doc.CategoryId)
            Dim word As Object = ds.GetValue("SELECT Word FROM T_DOC_WORDTOCAT WHERE CategoryId=" & doc.CategoryId & " AND WID=" & doc.WordId)
            ds.ExcecuteNonQuery("INSERT INTO ixDoc (ObjId,RKV,RKVID,Name,Label,ToolTip,Path,Ext,Type,Words,Categories,UId,ContextId) VALUES (126,@rkv,@rkvid,@name,@label,@tooltip,@path,@ext,'A',@words,@categories,@uid,0)",
                {ds.GetNewParameter("@rkv", doc.KeyType.ToString), ds.GetNewParameter("@rkvid", doc.Key), ds.GetNewParameter("@name", doc.Name),
                 ds.GetNewParameter("@label", doc.Label), ds.GetNewParameter("@tooltip", doc.Tooltip), ds.GetNewParameter("@path", folder),
                 ds.GetNewParameter("@ext", IO.Path.GetExtension(doc.DestFile).TrimStart("."c)), ds.GetNewParameter("@words", word),
                 ds.GetNewParameter("@categories", cat), ds.GetNewParameter("@uid", userId)})
            doc.ID = CInt(ds.GetValue("SELECT max(ID) FROM ixDoc"))
            ds.ExcecuteNonQuery("INSERT INTO T_DOC_EXT (CategoryID,WID,RKV_ID,DocID,Bezeichnung,AZ,Datum_Vertrag,Datum_Beginn,Datum_Ende,Datum_Erinnerung) VALUES (@catid,@wid,@rkvid,@docid,@bez,@az,@datv,@datb,@date,@datr)",
                {ds.GetNewParameter("@catid", doc.CategoryId), ds.GetNewParameter("@wid", doc.WordId), ds.GetNewParameter("@rkvid", doc.Key),
                 ds.GetNewParameter("@docid", doc.ID), ds.GetNewParameter("@bez", doc.Description), ds.GetNewParameter("@az", doc.AZ),
                 ds.GetNewParameter("@datv", DateText(doc.DateContract)), ds.GetNewParameter("@datb", DateText(doc.DateBegin)),
                 ds.GetNewParameter("@date", DateText(doc.DateEnd)), ds.GetNewParameter("@datr", DateText(doc.DateReminder))})
            If doc.DateReminder.HasValue Then
                ' the text as the edit of a link builds it: Bezeichnung or name, AZ, Kurzinfo
                Dim text As String = If(String.IsNullOrEmpty(doc.Description), doc.Name, doc.Description)
                If Not String.IsNullOrEmpty(doc.AZ) Then text &= " AZ: " & doc.AZ
                If Not String.IsNullOrEmpty(doc.Tooltip) Then text &= " Kurzinfo: " & doc.Tooltip
                FMTerminLayer.SaveTermin(ds, "Dokumente", text, "Allgemeine Dokumente", doc.DateReminder, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, doc.ID, "", "Dokumente",
                                         String.Join(";", doc.Mails), "", "", "", "", "", "", "", 0, 0, 0, 0)
            End If
            Return doc.ID
        End Function

        ''' <summary>The document's file (DestFile), or Nothing when there is no such document.</summary>
        Public Shared Function LoadDocumentThumbnail(ByVal docId As Integer, ByVal ds As ISHDataSource) As Document
            Dim dt As DataTable = ds.RunQuery("SELECT Path, Name, Ext FROM ixDoc WHERE ID=@id", {ds.GetNewParameter("@id", docId)})
            If dt Is Nothing OrElse dt.Rows.Count = 0 Then Return Nothing
            Dim r As DataRow = dt.Rows(0)
            Return New Document With {.ID = docId, .Name = Convert.ToString(r("Name")), .DestFile = IO.Path.Combine(Convert.ToString(r("Path")), Convert.ToString(r("Name")) & "." & Convert.ToString(r("Ext")))}
        End Function

        ''' <summary>The image stored for the document in t_doc_bin.</summary>
        Public Shared Function GetImageFromDatabaseDocument(ByVal ds As ISHDataSource, ByVal docId As Integer, ByVal kind As String) As Image
            Dim data As Object = ds.GetValue("SELECT DocumentData FROM t_doc_bin WHERE DocId=" & docId)
            If data Is Nothing OrElse IsDBNull(data) Then Return Nothing
            Using ms As New IO.MemoryStream(DirectCast(data, Byte()))
                Return New Bitmap(Image.FromStream(ms))
            End Using
        End Function

        ''' <summary>
        ''' Opens the document's file with the program the setting RKVView.Documents.OpenWith
        ''' names, or else with the program registered for it.
        ''' </summary>
        Public Shared Sub OpenDocument(ByVal docId As Integer, ByVal ds As ISHDataSource)
            Dim doc As Document = LoadDocumentThumbnail(docId, ds)
            If doc Is Nothing Then Return
            Dim program As String = PropertyService.Get("RKVView.Documents.OpenWith", "")
            If program = "" Then
                Process.Start(New ProcessStartInfo(doc.DestFile) With {.UseShellExecute = True})
            Else
                Process.Start(New ProcessStartInfo(program, """" & doc.DestFile & """") With {.UseShellExecute = False})
            End If
        End Sub
    End Class

End Namespace

Namespace ISH.BLL
    ''' <summary>Document categories and words (subcategories).</summary>
    Public Class FMDocuments
        Public Shared Sub CreateCategory(ByVal ds As ISHDataSource, ByVal categoryId As Integer, ByVal category As String, ByVal catDir As String, ByVal providedName As String)
            If ds.GetValue("SELECT CategoryId FROM T_DOC_CAT WHERE CategoryId=" & categoryId) Is Nothing Then
                ds.ExcecuteNonQuery("INSERT INTO T_DOC_CAT (CategoryId, Category, CatDir, ProvidedName) VALUES (@id, @cat, @dir, @pn)",
                    {ds.GetNewParameter("@id", categoryId), ds.GetNewParameter("@cat", category), ds.GetNewParameter("@dir", catDir), ds.GetNewParameter("@pn", providedName)})
            End If
        End Sub

        Public Shared Sub CreateWord(ByVal ds As ISHDataSource, ByVal categoryId As Integer, ByVal wid As Integer, ByVal word As String)
            If ds.GetValue("SELECT WID FROM T_DOC_WORDTOCAT WHERE CategoryId=" & categoryId & " AND WID=" & wid) Is Nothing Then
                ds.ExcecuteNonQuery("INSERT INTO T_DOC_WORDTOCAT (CategoryId, WID, Word) VALUES (@id, @wid, @word)",
                    {ds.GetNewParameter("@id", categoryId), ds.GetNewParameter("@wid", wid), ds.GetNewParameter("@word", word)})
            End If
        End Sub
    End Class

    ''' <summary>Appointments (reminders) by the id of what they belong to, kept in rkvview.t_termine.</summary>
    Public Class FMTerminLayer
        Public Shared Function GetTerminByZUIDandBereich(ByVal ds As ISHDataSource, ByVal zuId As Integer, ByVal bereich As String, ByVal typ As String) As DataTable
            Return ds.RunQuery("select * from rkvview.t_termine where zu_id = @zuid and bereich = @bereich and typ = @typ",
                {ds.GetNewParameter("@zuid", zuId), ds.GetNewParameter("@bereich", bereich), ds.GetNewParameter("@typ", typ)})
        End Function

        Public Shared Sub UpdateTermin(ByVal ds As ISHDataSource, ByVal bereich As String, ByVal typ As String, ByVal zuId As Integer, ByVal datum As Date?)
            ds.ExcecuteNonQuery("update rkvview.t_termine set datum = @datum where zu_id = @zuid and bereich = @bereich and typ = @typ",
                {ds.GetNewParameter("@datum", If(datum.HasValue, CObj(datum.Value), DBNull.Value)), ds.GetNewParameter("@zuid", zuId), ds.GetNewParameter("@bereich", bereich), ds.GetNewParameter("@typ", typ)})
        End Sub

        Public Shared Sub SaveTermin(ByVal ds As ISHDataSource, ByVal typ As String, ByVal text As String, ByVal bereich As String, ByVal datum As Date?,
                                     ByVal p5 As Object, ByVal p6 As Object, ByVal p7 As Object, ByVal p8 As Object, ByVal p9 As Object, ByVal p10 As Object,
                                     ByVal zuId As Integer, ByVal p12 As String, ByVal kategorie As String, ByVal mail As String,
                                     ByVal p15 As String, ByVal p16 As String, ByVal p17 As String, ByVal p18 As String, ByVal p19 As String, ByVal p20 As String, ByVal p21 As String,
                                     ByVal p22 As Integer, ByVal p23 As Integer, ByVal p24 As Integer, ByVal p25 As Integer)
            ds.ExcecuteNonQuery("insert into rkvview.t_termine (zu_id, bereich, typ, text, datum, mail) values (@zuid, @bereich, @typ, @text, @datum, @mail)",
                {ds.GetNewParameter("@zuid", zuId), ds.GetNewParameter("@bereich", bereich), ds.GetNewParameter("@typ", typ), ds.GetNewParameter("@text", text),
                 ds.GetNewParameter("@datum", If(datum.HasValue, CObj(datum.Value), DBNull.Value)), ds.GetNewParameter("@mail", mail)})
        End Sub
    End Class
End Namespace

Namespace ISH.BLL.DRARALIO
    ''' <summary>Waits until the document server's answer file appears (OK) or the timeout in minutes ends (Cancel).</summary>
    Public Class FDocServerTimeout
        Inherits Form
        Private ReadOnly m_File As String
        Private ReadOnly m_Until As Date
        Private WithEvents m_Timer As New Timer With {.Interval = 500}

        Public Sub New(ByVal timeoutMinutes As Integer, ByVal answerFile As String)
            m_File = answerFile
            m_Until = Now.AddMinutes(timeoutMinutes)
            Text = "Dokumentenserver..."
            Controls.Add(New Label With {.Text = "Warte auf den Dokumentenserver...", .Dock = DockStyle.Fill})
        End Sub

        Protected Overrides Sub OnShown(e As EventArgs)
            MyBase.OnShown(e)
            m_Timer.Start()
        End Sub

        Private Sub m_Timer_Tick(sender As Object, e As EventArgs) Handles m_Timer.Tick
            If IO.File.Exists(m_File) Then
                m_Timer.Stop()
                DialogResult = DialogResult.OK
            ElseIf Now > m_Until Then
                m_Timer.Stop()
                DialogResult = DialogResult.Cancel
            End If
        End Sub
    End Class
End Namespace

Namespace DocServerLib
    Public Class DocServer
        Public Shared ReadOnly Property SettingDocServerVerifyPath As String
            Get
                Return ISH.PropertyService.Get("RKVView.Documents.DocServerVerifyPath", "")
            End Get
        End Property
    End Class

    ''' <summary>A job file for the document server: what to do with which file, and the answer.</summary>
    Public Class DocJob
        Public Property Action As String
        Public Property Source As String
        Public Property Dest As String
        Public Property FileName As String
        Public Property Overwrite As Boolean
        Public Property UserName As String
        Public Property JobStatus As String = ""
        Public Property Reason As String = ""
        Public Property JobId As String = Guid.NewGuid.ToString("N")

        Public Sub New()
        End Sub

        Public Sub New(ByVal action As String, ByVal source As String, ByVal dest As String, ByVal fileName As String, ByVal overwrite As Boolean, ByVal userName As String, ByVal p7 As Boolean, ByVal p8 As Boolean)
            Me.Action = action
            Me.Source = source
            Me.Dest = dest
            Me.FileName = fileName
            Me.Overwrite = overwrite
            Me.UserName = userName
        End Sub

        Public ReadOnly Property JobFileName As String
            Get
                Return JobId & ".xml"
            End Get
        End Property

        Public ReadOnly Property JobWorkingFileName As String
            Get
                Return JobId & "_" & FileName
            End Get
        End Property

        Public Sub ToXML(ByVal folder As String)
            Dim x As New System.Xml.Serialization.XmlSerializer(GetType(DocJob))
            Using w As New IO.StreamWriter(IO.Path.Combine(folder, JobFileName))
                x.Serialize(w, Me)
            End Using
        End Sub

        Public Shared Function FromXML(ByVal file As String) As DocJob
            Try
                Dim x As New System.Xml.Serialization.XmlSerializer(GetType(DocJob))
                Using r As New IO.StreamReader(file)
                    Return DirectCast(x.Deserialize(r), DocJob)
                End Using
            Catch ex As Exception
                Return Nothing
            End Try
        End Function
    End Class
End Namespace
