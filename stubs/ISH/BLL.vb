' Stand-in for the host framework's business layer (ISH.BLL and its helpers), which is not to be
' had: the drawing's object keys, localisation texts, plan images, plan-transfer changes, the
' report universe, the clipboard and the snap dialog. Data comes from the stand-in database
' (tables rkvview.t_resources, rkvview.t_universe_columns, rkvview.t_plan_uebernahme,
' rkvview.t_plan_changes).
Imports ISH.XMLStructure
Imports ISH.XMLStructure.XMLDocument
Imports ISH.ISH2DEngine.ISHGraphObjects
Imports ISH.ISH2DEngine.ISHDocuments
Imports ISH.ISHGeometrics

Namespace ISH.BLL.Common
    ''' <summary>Keys of the current drawing's elements.</summary>
    Public Class ObjectKeyProvider
        Private Shared Function Rooms() As IEnumerable(Of ISHGBase)
            If XMLDoc.CurrentXMLDoc Is Nothing OrElse XMLDoc.CurrentXMLDoc.GraphDoc Is Nothing Then Return New ISHGBase() {}
            Return XMLDoc.CurrentXMLDoc.GraphDoc.Elements.Cast(Of ISHGBase).Where(Function(b) b.GewerkID = 49 AndAlso b.RKVId IsNot Nothing AndAlso b.RKVId.Length >= 14)
        End Function

        ''' <summary>The floor ids (first 14 characters) of the drawing's rooms, each once.</summary>
        Public Shared Function GetFloorIds_FromROOMs_Arr() As String()
            Return Rooms().Select(Function(b) b.RKVId.Substring(0, 14)).Distinct.ToArray
        End Function

        ''' <summary>The same floor ids as a quoted SQL IN list ('a','b'); "" without rooms.</summary>
        Public Shared Function GetFloorIds_FromROOMs_SQLIn() As String
            Return String.Join(",", GetFloorIds_FromROOMs_Arr.Select(Function(s) "'" & s.Replace("'", "''") & "'"))
        End Function

        ''' <summary>The RKV ids of the selected elements as a quoted SQL IN list; "" without selection.</summary>
        Public Shared Function GetRKVIds_FromCurrentSel_SQLIn(ByVal areaType As String) As String
            If XMLDoc.CurrentXMLDoc Is Nothing OrElse XMLDoc.CurrentXMLDoc.GraphDoc Is Nothing Then Return ""
            Return String.Join(",", XMLDoc.CurrentXMLDoc.GraphDoc.SelectedObjects.Cast(Of ISHGBase).Where(Function(b) b.RKVId <> "").Select(Function(b) "'" & b.RKVId.Replace("'", "''") & "'").Distinct)
        End Function
    End Class
End Namespace

Namespace ISH.Localization
    ''' <summary>Texts by key in the current language.</summary>
    Public Class ResourceManager
        Public Shared Property Instance As New ResourceManager(New Dictionary(Of String, String))
        Private ReadOnly m_Texts As Dictionary(Of String, String)

        Public Sub New(ByVal texts As Dictionary(Of String, String))
            m_Texts = texts
        End Sub

        ''' <summary>The text of the key; the key itself when there is none.</summary>
        Public Function GetResource(ByVal key As String) As Object
            Return If(m_Texts.ContainsKey(key), m_Texts(key), key)
        End Function
    End Class
End Namespace

Namespace ISH.BLL.Localization
    Public Class ISHResourceManager
        ''' <summary>Loads the texts of one language from rkvview.t_resources into ResourceManager.Instance.</summary>
        Public Shared Sub Initialize(ByVal ds As ISHDataSource, ByVal language As String, ByVal fallback As Object)
            Dim texts As New Dictionary(Of String, String)
            Dim dt As DataTable = ds.RunQuery("select reskey, text from rkvview.t_resources where lang = @lang", {ds.GetNewParameter("@lang", language)})
            If dt IsNot Nothing Then
                For Each r As DataRow In dt.Rows
                    texts(CStr(r("reskey"))) = Convert.ToString(r("text"))
                Next
            End If
            ISH.Localization.ResourceManager.Instance = New ISH.Localization.ResourceManager(texts)
        End Sub
    End Class
End Namespace

Namespace ISH.BLL
    ''' <summary>Plan images: a plain PNG of the requested size with the centre marked.</summary>
    Public Class FMWebPlan
        Private Shared Function Png(ByVal width As Double, ByVal height As Double, ByVal caption As String) As Byte()
            Using bmp As New Bitmap(Math.Max(1, CInt(width)), Math.Max(1, CInt(height)))
                Using g As Graphics = Graphics.FromImage(bmp)
                    g.Clear(Color.White)
                    g.DrawRectangle(Pens.Black, 0, 0, bmp.Width - 1, bmp.Height - 1)
                    g.DrawString(caption, SystemFonts.DefaultFont, Brushes.Black, 4, 4)
                End Using
                Using ms As New IO.MemoryStream
                    bmp.Save(ms, Imaging.ImageFormat.Png)
                    Return ms.ToArray
                End Using
            End Using
        End Function

        Public Shared Function GetPlanImageFromPoint(ByVal ds As ISHDataSource, ByVal roomId As Guid, ByVal layers As Object, ByVal center As ISHPoint, ByVal width As Double, ByVal height As Double, ByVal imgWidth As Double, ByVal imgHeight As Double, ByVal withLegend As Boolean) As Byte()
            Return Png(imgWidth, imgHeight, String.Format("Grundriss {0} ({1};{2})", roomId, center.X, center.Y))
        End Function

        Public Shared Function GetPlanOverview(ByVal ds As ISHDataSource, ByVal roomId As Guid, ByVal layers As Object, ByVal scale As Integer, ByVal center As ISHPoint, ByVal width As Double, ByVal height As Double, ByVal imgWidth As Double, ByVal imgHeight As Double) As Byte()
            Return Png(imgWidth, imgHeight, String.Format("Lageplan {0} 1:{1}", roomId, scale))
        End Function
    End Class

    ''' <summary>Plan transfers and their changes.</summary>
    Public Class FMDwgChange
        Public Shared Function SelectPlanUebernahme(ByVal ds As ISHDataSource) As DataTable
            Return ds.RunQuery("select * from rkvview.t_plan_uebernahme order by crdat desc")
        End Function

        Public Shared Function SelectPlanChanges(ByVal ds As ISHDataSource, ByVal uebernahmeId As Integer) As DataTable
            Return ds.RunQuery("select * from rkvview.t_plan_changes where uebernahme_id = @id order by rkv_id", {ds.GetNewParameter("@id", uebernahmeId)})
        End Function

        Public Shared Sub SetPlanUbernahmeFreigegeben(ByVal ds As ISHDataSource, ByVal uebernahmeId As Integer)
            ds.ExcecuteNonQuery("update rkvview.t_plan_uebernahme set freigegeben = @date where autoid = @id", {ds.GetNewParameter("@date", Now), ds.GetNewParameter("@id", uebernahmeId)})
        End Sub
    End Class

    ''' <summary>The report universe: the columns each data set offers.</summary>
    Public Class UniversHelper
        Public Shared Function GetUniverseColumns(ByVal ds As ISHDataSource) As DataTable
            Return ds.RunQuery("select DATASET_ID, REPORT_COLUMN_NAME, COLUMN_DISPLAY_NAME, DATASOURCE_DISPLAYNAME, COLUMN_NAME, DATATYPE from rkvview.t_universe_columns order by COLUMN_DISPLAY_NAME")
        End Function
    End Class
End Namespace

Namespace ISH
    Public Class Utilites
        Public Class Clipboard
            Public Shared Sub SetText(ByVal text As String)
                System.Windows.Forms.Clipboard.SetText(text)
            End Sub
        End Class

        Public Class Info
            Public Shared ReadOnly Property UserName As String
                Get
                    Return Environment.UserName
                End Get
            End Property
        End Class
    End Class

End Namespace

Namespace ISH.ISH2DEngine
    ''' <summary>Chooses the snap mode of a drawing.</summary>
    Public Class FSnapPointMode
        Inherits Form
        Private ReadOnly m_Mode As New NumericUpDown With {.Dock = DockStyle.Top, .Maximum = 255}

        Public Sub New(ByVal graphDoc As ISHGDocument)
            Text = "Fangmodus"
            Controls.Add(m_Mode)
            Dim ok As New Button With {.Text = "OK", .Dock = DockStyle.Bottom, .DialogResult = DialogResult.OK}
            Controls.Add(ok)
            AcceptButton = ok
        End Sub

        Public Property SnapMode As Integer
            Get
                Return CInt(m_Mode.Value)
            End Get
            Set(value As Integer)
                m_Mode.Value = value
            End Set
        End Property
    End Class
End Namespace

Namespace ISH.DragDrop
    ''' <summary>Reads files dropped from a mail program: their names and contents.</summary>
    Public Class OutlookDataObject
        Private ReadOnly m_Data As DataObject
        Public Sub New(ByVal data As DataObject)
            m_Data = data
        End Sub
        Public Function GetData(ByVal format As String) As Object
            Return m_Data.GetData(format)
        End Function
        Public Function GetData(ByVal format As String, ByVal index As Integer) As Object
            Dim o As Object = m_Data.GetData(format)
            If TypeOf o Is Array Then Return DirectCast(o, Array).GetValue(index)
            Return o
        End Function
    End Class
End Namespace
