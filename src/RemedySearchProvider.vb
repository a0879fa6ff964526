' Runs a plug-in search over Remedy inventory data through the data source passed to the
' constructor. The constructor registers eight string search fields. Search builds a result with
' matching columns and hands it to SearchEDV, which runs one parameterised SQL query and adds one
' entry per returned row. The keys NAME through KLAPPE must stay identical in AddParameters, the
' result columns and the Select Case in SearchEDV; otherwise a field's value is ignored.
Option Strict Off
Option Explicit On
Imports ISH.Search
Imports ISH.XMLStructure
Imports System.Data.Common
Imports ISH.PlugInLib
Public Class RemedySearchProvider
	Inherits SearchProviderBase
	
	''' <summary>
	''' Shared slot for one provider; nothing in this class sets it, so callers assign it through
	''' Instance.
	''' </summary>
	Private Shared m_Instance As RemedySearchProvider
	Private m_ds As ISHDataSource
	
	Shared Property Instance() As RemedySearchProvider
		Get
			Return m_Instance
		End Get
		Set(ByVal Value As RemedySearchProvider)
			m_Instance = Value
		End Set
	End Property
	
	
	Sub New(ByVal ds As ISHDataSource)
		MyBase.New
		m_Id = Guid.NewGuid
		m_ds = ds
		m_Name = "RemedySearchProvider"
		m_DisplayName = "Suche nach EDV Inventar (Remedy)"
		m_Description = m_DisplayName
		AddParameters
	End Sub
	
	''' <summary>
	''' The first argument of each parameter is the key SearchEDV switches on, so renaming one here
	''' needs the same change there.
	''' </summary>
	Private Sub AddParameters()
		m_Parameters = New System.Collections.Generic.List(Of ISearchParameter)
		m_Parameters.Add(New SearchParameter("NAME", "Name", GetType(String)))
		m_Parameters.Add(New SearchParameter("BARCODE", "Barcode", GetType(String)))
		m_Parameters.Add(New SearchParameter("NODENAME", "Nodename", GetType(String)))
		m_Parameters.Add(New SearchParameter("SERIENNUMMER", "Seriennummer", GetType(String)))
		m_Parameters.Add(New SearchParameter("TYPE", "Typenbezeichnung", GetType(String)))
		m_Parameters.Add(New SearchParameter("KATEGORIE", "Kategorie", GetType(String)))
		m_Parameters.Add(New SearchParameter("ANMERKUNG", "Anmerkung", GetType(String)))
		m_Parameters.Add(New SearchParameter("KLAPPE", "Klappe", GetType(String)))
	End Sub
	
	Public Overrides Function Search(ByVal Parameter As System.Collections.Generic.List(Of ISearchParameter)) As ISearchResultList
		Dim oRet As ISearchResultList
		Try
			' Columns are added before the query runs, so an unauthorised search still returns a
			' result with the full column set.
			Dim oResult As New SearchResult
			oResult.Columns.Add(New SearchResultColumn("NAME", "Name", GetType(String)))
			oResult.Columns.Add(New SearchResultColumn("BARCODE", "Barcode", GetType(String)))
			oResult.Columns.Add(New SearchResultColumn("NODENAME", "Nodename", GetType(String)))
			oResult.Columns.Add(New SearchResultColumn("SERIENNUMMER", "Seriennummer", GetType(String)))
			oResult.Columns.Add(New SearchResultColumn("TYPE", "Typenbezeichnung", GetType(String)))
			oResult.Columns.Add(New SearchResultColumn("KATEGORIE", "Kategorie", GetType(String)))
			oResult.Columns.Add(New SearchResultColumn("ANMERKUNG", "Anmerkung", GetType(String)))
			oResult.Columns.Add(New SearchResultColumn("KLAPPE", "Klappe", GetType(String)))
			SearchEDV(oResult, Parameter)
			oRet = oResult
		Catch ex As Exception
			MsgBox("Fehler beim Suchen nach Inventar." & vbNewLine & ex.Message, MsgBoxStyle.Critical, "Fehler...")
		End Try
		Return oRet
	End Function
	
	Private Sub SearchEDV(ByVal result As SearchResult, ByVal Parameter As System.Collections.Generic.List(Of ISearchParameter))
		' Without read permission on the Applixdaten policy the query is skipped, and the result
		' keeps its columns but gets no rows.
		Dim bAllowReadEDV As Boolean = PlugInManager.Instance.SecurityProvider.GetInheritedSecPolicy("Applixdaten").AllowRead
		If bAllowReadEDV = True Then
			Dim sSql As String	
			sSql = "select tel.vorname + ' ' + tel.nachname AS NAME,"&vbNewLine
			sSql = sSql & "r.BARCODE,r.NODENAME,r.SERIENNUMMER,r.TYPE,r.KATEGORIE,r.STANDORTL,r.ANMERKUNG,rm.BENUTZERCODE,"&vbNewLine
			sSql = sSql & "tel.KLAPPE, ap.RKV_ID"&vbNewLine
			sSql = sSql & "from T_PVADW_REMEDY_MITARBEITER as rm"&vbNewLine
			sSql = sSql & "inner join T_PVADW_REMEDY as r on rm.PCNN = r.NODENAME"&vbNewLine
			' Directory ids have seven digits: BENUTZERCODE from its fourth character on is
			' left-padded with zeros and cut to seven, e.g. ABC123 gives 123, then 0000000123,
			' then 0000123.
			sSql = sSql & "inner join T_telvz_vwMitarbeiterErw as tel on tel.Id = right('0000000' + SUBSTRING(rm.BENUTZERCODE,4,100),7)"&vbNewLine
			sSql = sSql & "left join T_FM_BELEG_APKLAPPEN_ZUWEISUNG as ap on tel.Klappe = ap.Klappe --and db.RKV_ID = LEFT(ap.RKV_ID,10)"&vbNewLine
			sSql = sSql & "left join T_ITEMS_POINT as itemsp on ap.RKV_ID = itemsp.RKV_ID" &vbNewLine
			' Keeps points with no END_DATE and a GEWERK_ID of 196 or absent, drops RAUMNR_DESK
			' assignments and employees without an extension; rows with no matching point pass
			' these tests through the left joins.
			sSql = sSql & "where ((itemsp.END_DATE is null and isnull(itemsp.GEWERK_ID,196)=196) and isnull(ap.RKV_ID,'') <> 'RAUMNR_DESK'  and LEN(ISNULL(tel.klappe,''))>0) and "&vbNewLine
			sSql = sSql & "(" & vbNewLine
			sSql = sSql & "(tel.vorname + ' ' + tel.nachname) like @name and r.barcode like @barcode and r.nodename like @nodename and r.SERIENNUMMER like @seriennummer and" & vbNewLine
			' Only anmerkung is wrapped in isnull, so a % filter also matches devices without a
			' note, while NULL values in the other columns never match.
			sSql = sSql & "r.TYPE like @type and r.kategorie like @kategorie and isnull(r.anmerkung,'') like @anmerkung and tel.klappe like @klappe"&vbNewLine
			sSql = sSql & ")" & vbNewLine
			sSql = sSql & "order by tel.Vorname + '_' + tel.Nachname + '_' + rm.BENUTZERCODE,r.NODENAME" & vbNewLine
			
			Dim oP1, oP2, oP3, oP4, oP5, oP6, oP7, oP8 As Object
			' A field missing from the passed list stays DBNull, and a LIKE against NULL matches
			' no row, so every field must be supplied for results to appear.
			oP1 = DBNull.Value
			oP2 = DBNull.Value
			oP3 = DBNull.Value
			oP4 = DBNull.Value
			oP5 = DBNull.Value
			oP6 = DBNull.Value
			oP7 = DBNull.Value
			oP8 = DBNull.Value
			For Each op As ISearchParameter In Parameter
				Select Case op.Name
					Case "NAME"
						' An empty value becomes the wildcard %, which matches any non-null value.
						oP1 = IIf(op.Value = String.Empty, "%", op.Value)
					Case "BARCODE"
						oP2 = IIf(op.Value = String.Empty, "%", op.Value)
					Case "NODENAME"
						oP3 = IIf(op.Value = String.Empty, "%", op.Value)
					Case "SERIENNUMMER"
						oP4 = IIf(op.Value = String.Empty, "%", op.Value)
					Case "TYPE"
						oP5 = IIf(op.Value = String.Empty, "%", op.Value)
					Case "KATEGORIE"
						oP6 = IIf(op.Value = String.Empty, "%", op.Value)
					Case "ANMERKUNG"
						oP7 = IIf(op.Value = String.Empty, "%", op.Value)
					Case "KLAPPE"
						oP8 = IIf(op.Value = String.Empty, "%", op.Value)
				End Select
			Next
			Dim PP As New Generic.List(Of DbParameter)
			PP.Add(m_ds.GetNewParameter("@name", oP1))
			PP.Add(m_ds.GetNewParameter("@barcode", oP2))
			PP.Add(m_ds.GetNewParameter("@nodename", oP3))
			PP.Add(m_ds.GetNewParameter("@seriennummer", oP4))
			PP.Add(m_ds.GetNewParameter("@type", oP5))
			PP.Add(m_ds.GetNewParameter("@kategorie", oP6))
			PP.Add(m_ds.GetNewParameter("@anmerkung", oP7))
			PP.Add(m_ds.GetNewParameter("@klappe", oP8))
			
			'Prozentzeichen konvertieren
			For Each parametr As DbParameter In PP
				' Users type * as a wildcard, and it is rewritten to the SQL %, e.g. Mei* becomes
				' Mei%.
				If Not IsDBNull(parametr.Value) AndAlso parametr.Value <> String.Empty Then
					parametr.Value = parametr.Value.ToString.Replace("*", "%")
				End If
			Next
			
			Dim dt As DataTable = m_ds.RunQuery(sSql, PP.ToArray)
			' Rows are walked from last to first and each is inserted at position 0, so entries
			' keep the query's order: A, B, C are inserted as C, then B before it, then A.
			For i As Integer = dt.Rows.Count - 1 To 0 Step - 1
				Dim sRkvID As String = ""
				If dt.Rows(i).Item("rkv_id").ToString <> String.Empty Then sRkvID = CStr(dt.Rows(i).Item("rkv_id"))
				Dim dr As DataRow = dt.Rows(i)
				Dim absch As RKVElement = Nothing
				' Only rows with a workplace assignment get a navigation element; otherwise the
				' attachment array holds a single Nothing.
				If sRkvID <> String.Empty Then
					absch = New RKVElement("Gehe zu Arbeitsplatz (" & dr.Item("rkv_id") & ")", sRkvID, RKVElements.Arbeitsplatz)
				End If
				Dim sre As New SearchResultEntryForDataRow(dr, New IAttachedBase() {absch})
				result.InsertResultEntry(sre, 0)
			Next
		End If
	End Sub
	
End Class
