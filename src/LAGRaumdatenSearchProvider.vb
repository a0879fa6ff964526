''' <summary>
''' Searches LAG room data by room key, room-book number, room id, database id, usage or property name. It returns
''' only rooms whose id passes the DataSearch project check.
''' </summary>
Public Class LAGRaumdatenSearchProvider
    Inherits ISH.Search.SearchProviderBase
    ''' <summary>
    ''' Holds whatever provider is assigned to it; nothing in this class sets it.
    ''' </summary>
    Private Shared m_Instance As LAGRaumdatenSearchProvider
    Public Shared Property Instance() As LAGRaumdatenSearchProvider
        Get
            Return m_Instance
        End Get
        Set(ByVal value As LAGRaumdatenSearchProvider)
            m_Instance = value
        End Set
    End Property

    Private m_ds As ISH.XMLStructure.ISHDataSource

    Public Sub New(ByVal ds As ISH.XMLStructure.ISHDataSource)
        MyBase.New()
        m_Id = Guid.NewGuid()

        m_ds = ds
        m_Name = "LAGRaumdatenSearchProvider" 
        m_DisplayName = "Raumsuche LAG"
        m_Description = m_DisplayName

        AddParameters()
    End Sub

    Private Sub AddParameters()
        m_Parameters = New List(Of ISH.Search.ISearchParameter)
        ' No SQL expressions are given here. Search binds each parameter by name to a fixed
        ' placeholder, with DBID going to @dbid.
        m_Parameters.Add(New ISH.Search.SearchParameter("TSNR", "Türschildnummer", GetType(String)))
        m_Parameters.Add(New ISH.Search.SearchParameter("RBNR", "Raumbuchnummer", GetType(String)))
        m_Parameters.Add(New ISH.Search.SearchParameter("RKVID", "Rkv-Id", GetType(String)))
        m_Parameters.Add(New ISH.Search.SearchParameter("NUTZUNG", "Raumnutzung", GetType(String)))
        m_Parameters.Add(New ISH.Search.SearchParameter("LIEGBEZ", "Liegenschaftsbezeichnung", GetType(String)))
        m_Parameters.Add(New ISH.Search.SearchParameter("DBID", "Raum ID (DB)", GetType(String)) )
    End Sub

    Public Overloads Overrides Function Search(ByVal Parameter As List(Of ISH.Search.ISearchParameter)) As ISH.Search.ISearchResultList
        Try
            Dim strSQL As String

            ' Each condition has the form "column like @p or @p is null", so a parameter bound to
            ' DBNull switches its filter off, and six empty values return every room.
            strSQL = ""
            strSQL &= "select tr.RAUM_BODENBELAG_TEXT,tr.RAUM_VERWENDUNG_TEXT, vr.*,lieg.wirtschaftskoerper as LiegBez,obj.bez as ObjBez" & vbCrLf
            strSQL &= "from lag.vi_cafm_rz_raum as vr" & vbCrLf
            strSQL &= "left join lag.tb_cafm_raum as tr on vr.raum_id = tr.raum_id" & vbCrLf
            strSQL &= "left join t_liegenschaft as lieg on left(vr.rkv_id,6)=lieg.liegid" & vbCrLf
            ' The object join compares the 6-character property prefix and characters 8 to 10 of
            ' the room id: for 123456-789-..., that is liegid 123456 and objid 789.
            strSQL &= "left join t_objekt as obj on left(vr.rkv_id,6)=obj.liegid and substring(vr.rkv_id,8,3)=obj.[objid]" & vbCrLf
            strSQL &= "left join QRR_RAUM as qrr on vr.rkv_id = qrr.rkv_id" & vbCrLf
            strSQL &= "where ( (vr.RAUM_SCHL like @tsnr or @tsnr is null) and " & vbCrLf
            strSQL &= "(qrr.RAUMBUCHNUMMER like @rbnr or @rbnr is null) and " & vbCrLf
            strSQL &= "(vr.RKV_ID like @rkvid or @rkvid is null) and " & vbCrLf
            strSQL &= "(vr.raum_id like @dbid or @dbid is null) and " & vbCrLf
            strSQL &= "(vr.RAUM_NAME like @nutzung or @nutzung is null) and" & vbCrLf
            strSQL &= "(lieg.wirtschaftskoerper like @liegbez or @liegbez is null) )" & vbCrLf

            ' Column keys name columns of the query row, including fields from vr.* such as
            ' RAUM_FLAECHE_AUSW_VERW_WT.
            Dim erg As New ISH.Search.SearchResult
            erg.Columns.Add(New ISH.Search.SearchResultColumn("LiegBez", "Liegenschaft", GetType(String)))
            erg.Columns.Add(New ISH.Search.SearchResultColumn("ObjBez", "Objektbezeichnung", GetType(String)))
            erg.Columns.Add(New ISH.Search.SearchResultColumn("raum_schl", "Türschildnummer", GetType(String)))
            erg.Columns.Add(New ISH.Search.SearchResultColumn("rkv_id", "Rkv-Id", GetType(String)))
            erg.Columns.Add(New ISH.Search.SearchResultColumn("raum_name", "Raumnutzung", GetType(String)))
            erg.Columns.Add(New ISH.Search.SearchResultColumn("RAUM_FLAECHE_AUSW_VERW_WT", "Fläche", GetType(String)))
            erg.Columns.Add(New ISH.Search.SearchResultColumn("RAUM_BODENBELAG_TEXT", "Bodenbelag", GetType(String)))
            erg.Columns.Add(New ISH.Search.SearchResultColumn("DIN277_FTYP_NA_KURZ_NAME", "Nutzungsart", GetType(String)))
            erg.Columns.Add(New ISH.Search.SearchResultColumn("RAUM_FLAETYP_DIN277_TEXT", "Flächentyp DIN 277", GetType(String)))
            erg.Columns.Add(New ISH.Search.SearchResultColumn("RAUM_ACHSEN_ANZ", "Anz. Achsen", GetType(String)))
            erg.Columns.Add(New ISH.Search.SearchResultColumn("RAUM_ANMERK_TEXT", "Anmerkung", GetType(String)))
            erg.Columns.Add(New ISH.Search.SearchResultColumn("RAUM_VERWENDUNG_TEXT", "Verwendung", GetType(String)))
            erg.Columns.Add(New ISH.Search.SearchResultColumn("RAUM_ID", "RAUM ID (DB)", GetType(String)))
            ' All filters start as DBNull, so parameters missing from the caller's list stay
            ' disabled.
            Dim tsnr As Object = DBNull.Value
            Dim rbnr As Object = DBNull.Value
            Dim raumid As Object = DBNull.Value
            Dim rkvid As Object = DBNull.Value
            Dim nutzung As Object = DBNull.Value
            Dim liegbez As Object = DBNull.Value
            For Each s As ISH.Search.ISearchParameter In Parameter
                Select Case s.Name
                    Case "TSNR"
                        ' An empty value becomes DBNull, which turns the door-plate filter off.
                        tsnr = IIf(s.Value = String.Empty, DBNull.Value, s.Value)
                    Case "RBNR"
                        rbnr = IIf(s.Value = String.Empty, DBNull.Value, s.Value)
                    Case "DBID"
                        raumid = IIf(s.Value = String.Empty, DBNull.Value, s.Value)
                    Case "RKVID"
                        rkvid = IIf(s.Value = String.Empty, DBNull.Value, s.Value)
                    Case "NUTZUNG"
                        nutzung = IIf(s.Value = String.Empty, DBNull.Value, s.Value)
                    Case "LIEGBEZ"
                        liegbez = IIf(s.Value = String.Empty, DBNull.Value, s.Value)
                End Select
            Next
            ' Placeholder names must match those in the SQL text, and raumid binds to @dbid.
            Dim paras As New List(Of System.Data.Common.DbParameter)
            paras.Add(m_ds.GetNewParameter("@tsnr", tsnr))
            paras.Add(m_ds.GetNewParameter("@rbnr", rbnr))
            paras.Add(m_ds.GetNewParameter("@dbid", raumid))
            paras.Add(m_ds.GetNewParameter("@rkvid", rkvid))
            paras.Add(m_ds.GetNewParameter("@nutzung", nutzung))
            paras.Add(m_ds.GetNewParameter("@liegbez", liegbez))
            For Each p As System.Data.Common.DbParameter In paras
                ' Turns the user's * wildcard into SQL's %. For example, 123456-* becomes 123456-%
                ' and matches every room id with that prefix. A value without * must match the
                ' whole column text.
                If Not IsDBNull(p.Value) AndAlso p.Value <> String.Empty Then
                    p.Value = p.Value.ToString.Replace("*", "%")
                End If
            Next
            ' The six parameters are passed alongside the SQL text, so user input reaches the
            ' query only as parameter values.
            Dim dt As System.Data.DataTable = m_ds.RunQuery(strSQL, paras.ToArray)

            For Each r As DataRow In dt.Rows
                ' Rows without a room id are skipped entirely.
                Dim roomKey As String = r("rkv_id").ToString()
                If roomKey <> String.Empty Then
                    ' The DataSearch check uses at most the first 14 characters:
                    ' 123456-789-012-345-678 is checked as 123456-789-012, and a shorter id is
                    ' checked as it stands.
                    If roomKey.Length >= 14 Then
                        roomKey = roomKey.Substring(0, 14)
                    End If
                    If Not ISH.PlugInLib.PlugInManager.Instance.SecurityProvider.GetInheritedSecPolicyProjectDependend("DataSearch", roomKey).AllowRead Then
                        Continue For
                    End If

                    ' The room link uses the full, untruncated room id.
                    Dim erge As New ISH.Search.SearchResultEntryForDataRow(r, New ISH.Search.IAttachedBase() {New ISH.Search.RKVElement("Gehe zu Raum", r("rkv_id"), ISH.Search.RKVElements.Raum)})
                    ' Entries are appended, so the result keeps the order in which the database
                    ' returns rows.
                    erg.AddResultEntry(erge)
                End If
            Next
            Return erg

        Catch ex As Exception
            ' Errors go to LogHandler.ShowError together with the exception, and the method then
            ' returns Nothing.
            ISH.LogHandler.ShowError(GetType(LAGRaumdatenSearchProvider), "Fehler beim suchen." & vbCrLf & ex.Message, ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Uses VB Like, where ? matches one character and * matches any run, and returns the first
    ''' pattern group that searchString matches; here the only group is RKVID. Any string of six
    ''' characters followed by a dash matches the last pattern. With no match it returns an empty
    ''' pair whose key is Nothing.
    ''' </summary>
    Public Overrides Function SearchStringMatchesSearchPattern(ByVal searchString As String) As KeyValuePair(Of String, String())
        Dim searchPatterns As New Dictionary(Of String, String())

        searchPatterns.Add("RKVID", New String() {"??????-???-???-???-???", "??????-???-???-???-*", "??????-???-???-*", "??????-???-*", "??????-*"})

        For Each i As KeyValuePair(Of String, String()) In searchPatterns
            For Each s As String In i.Value
                If searchString Like s Then
                    Return i
                End If
            Next
        Next
        Return New KeyValuePair(Of String, String())
    End Function
End Class
