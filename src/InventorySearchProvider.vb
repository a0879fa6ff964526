''' <summary>
''' Searches inventory in two stores, an SAP inventory table and an asset table, and merges their
''' rows into one seven-column result. Search defines the columns, then calls SearchSAP and
''' SearchEDV. Each of those runs only if the user may read its data area. Each one points the
''' caller's parameters at its own SQL expressions, builds a filter through GetSQLWhere and queries
''' the data source. It keeps only rows whose room id passes a project-dependent read check. The
''' shared Instance property holds whatever provider is assigned to it, and each new provider gets a
''' fresh Guid and four search parameters.
''' </summary>
Public Class InventorySearchProvider
    Inherits ISH.Search.SearchProviderBase

    Private Shared m_Instance As InventorySearchProvider
    Public Shared Property Instance() As InventorySearchProvider
        Get
            Return m_Instance
        End Get
        Set(ByVal value As InventorySearchProvider)
            m_Instance = value
        End Set
    End Property

    Private m_ds As ISH.XMLStructure.ISHDataSource

    Public Sub New(ByVal ds As ISH.XMLStructure.ISHDataSource)
        MyBase.New()
        m_Id = Guid.NewGuid()

        m_ds = ds
        m_Name = "InventorySearchProvider" 
        m_DisplayName = "Suche nach Inventar"
        m_Description = m_DisplayName

        AddParameters()
    End Sub

    Private Sub AddParameters()
        m_Parameters = New List(Of ISH.Search.ISearchParameter)
        ' The last argument is the SQL expression the parameter is matched against. SearchSAP sets
        ' these same four expressions again, while SearchEDV points the inventory number at
        ' lrg_rz_inf_nr.
        m_Parameters.Add(New ISH.Search.SearchParameter("INVNR", "Inventarnummer", GetType(String), "", True, " LTrim(RTrim(Inventarnummer))"))
        m_Parameters.Add(New ISH.Search.SearchParameter("BEZ", "Bezeichnung", GetType(String), "", True, "LTrim(RTrim(Bezeichnung))"))
        m_Parameters.Add(New ISH.Search.SearchParameter("LIEGBEZ", "Liegenschaft", GetType(String), "", True, "isnull(lieg.wirtschaftskoerper,'')"))
        m_Parameters.Add(New ISH.Search.SearchParameter("OBJBEZ", "Objekt/Trakt", GetType(String), "", True, "isnull(obj.bez,'')"))
    End Sub

    Public Overloads Overrides Function Search(ByVal Parameter As List(Of ISH.Search.ISearchParameter)) As ISH.Search.ISearchResultList
        Try
            ' Column keys mirror the aliases and column names both queries select (INVNR, BEZ,
            ' LIEGBEZ, OBJBEZ, tuersnr, raumbuchnummer, rkv_id), because entries are built from
            ' the queries' data rows.
            Dim erg As New ISH.Search.SearchResult
            erg.Columns.Add(New ISH.Search.SearchResultColumn("INVNR", "Inventarnummer", GetType(String)))
            erg.Columns.Add(New ISH.Search.SearchResultColumn("BEZ", "Bezeichnung", GetType(String)))
            erg.Columns.Add(New ISH.Search.SearchResultColumn("LIEGBEZ", "Liegenschaft", GetType(String)))
            erg.Columns.Add(New ISH.Search.SearchResultColumn("OBJBEZ", "Objekt/Trakt", GetType(String)))
            erg.Columns.Add(New ISH.Search.SearchResultColumn("TUERSNR", "Türschildnummer", GetType(String)))
            erg.Columns.Add(New ISH.Search.SearchResultColumn("RAUMBUCHNUMMER", "Raumbuchnummer", GetType(String)))
            erg.Columns.Add(New ISH.Search.SearchResultColumn("RKV_ID", "Rkv Id", GetType(String)))

            ' SearchSAP runs first. Both methods insert at position 0, so the later SearchEDV rows
            ' end up ahead of the SAP rows, each block in its own query's order.
            SearchSAP(erg, Parameter)
            SearchEDV(erg, Parameter)

            Return erg
        Catch ex As Exception
            ' Any failure, including a query error, is shown in a modal message box, and the
            ' method then falls through to return Nothing.
            MsgBox("Fehler beim Suchen nach Person." & vbCrLf & ex.Message, MsgBoxStyle.Critical, "Fehler...")
        End Try
        Return Nothing
    End Function
    Private Sub SearchSAP(ByVal result As ISH.Search.SearchResult, ByVal Parameter As List(Of ISH.Search.ISearchParameter))
        '-----------------------------------------------------------------SAP-INVENTAR-------------------------------------------------------
        If ISH.PlugInLib.PlugInManager.Instance.SecurityProvider.GetInheritedSecPolicy("SAPInventar").AllowRead() = True Then
            ' "where 1=1" lets the filter below be appended with AND whether or not one exists.
            ' Property and object come from room id prefixes: for 123456-789-..., the first 6
            ' characters 123456 match lieg.liegid and the first 10, 123456-789, match liegid + '-'
            ' + objid.
            Dim strSQL As String = "select Inventarnummer as INVNR,BEZEICHNUNG as BEZ,ixfms_rkvid,qrr.tuersnr,qrr.raumbuchnummer,qrr.rkv_id," & vbCrLf _
                & "lieg.Wirtschaftskoerper as LIEGBEZ,obj.bez as OBJBEZ" & vbCrLf _
                & "from t_um_inventar_sap" & vbCrLf _
                & "left join qrr_raum as qrr on ixfms_rkvid = qrr.rkv_id" & vbCrLf _
                & "left join t_liegenschaft as lieg on left(qrr.rkv_id,6)=lieg.liegid" & vbCrLf _
                & "left join t_objekt as obj on left(qrr.rkv_id,10)=obj.liegid + '-' + obj.objid" & vbCrLf _
                & "where 1=1 " & vbCrLf

            ' Rewrites SQLName on the caller's own parameter objects, so it must run before
            ' GetSQLWhere. SearchEDV later overwrites them again, and parameters with other names
            ' keep their SQLName.
            For Each s As ISH.Search.ISearchParameter In Parameter
                Select Case s.Name
                    Case "INVNR"
                        s.SQLName = " LTrim(RTrim(Inventarnummer))"
                    Case "BEZ"
                        s.SQLName = "LTrim(RTrim(Bezeichnung))"
                    Case "LIEGBEZ"
                        s.SQLName = "isnull(lieg.wirtschaftskoerper,'')"
                    Case "OBJBEZ"
                        s.SQLName = "isnull(obj.bez,'')"
                End Select
            Next

            ' Only the first tuple item, the condition text, is used. An empty text means no
            ' filter is appended.
            Dim SQLWhere As String = GetSQLWhere(Parameter, True, AddressOf m_ds.GetNewParameter).Item1
            If SQLWhere<>String.Empty Then
                strSQL &= " AND " & SQLWhere & vbCrLf
            End If
            strSQL &= "order by lieg.wirtschaftskoerper,obj.bez,bezeichnung, inventarnummer"

            Dim dt As System.Data.DataTable = m_ds.RunQuery(strSQL)
            ' Walks backward so RemoveAt does not shift rows not yet visited, and so inserting
            ' each entry at position 0 leaves them in ORDER BY order.
            For i As Integer = dt.Rows.Count - 1 To 0 Step -1
                Dim rkv_id As String = ""
                If dt.Rows(i)("ixfms_rkvid").ToString<>String.Empty Then
                    rkv_id = dt.Rows(i)("ixfms_rkvid")
                End If
                ' Rows whose room id has fewer than 10 characters, including rows without one,
                ' stay in the table but are never added to the result.
                If rkv_id.Length >= 10 Then
                    ' The check uses the first 10 characters of the room id, the property and
                    ' object prefix, under the SAPInventar area.
                    If Not ISH.PlugInLib.PlugInManager.Instance.SecurityProvider.GetInheritedSecPolicyProjectDependend("SAPInventar", rkv_id.Substring(0, 10)).AllowRead Then
                        dt.Rows.RemoveAt(i)
                    Else
                        Dim dr As DataRow = dt.Rows(i)
                        Dim erge As New ISH.Search.SearchResultEntryForDataRow(dr)
                        If Not IsDBNull(dr("ixfms_rkvid")) AndAlso dr("ixfms_rkvid").ToString() <> String.Empty Then
                            ' Attaches a link to the room, labelled with the door-plate number
                            ' from the joined room row.
                            erge = New ISH.Search.SearchResultEntryForDataRow(dr, New ISH.Search.IAttachedBase() {New ISH.Search.RKVElement("Gehe zu Raum (" & dr("Tuersnr") & ")", rkv_id, ISH.Search.RKVElements.Raum)})
                        End If
                        result.InsertResultEntry(erge, 0)
                    End If
                End If
            Next

        End If
    End Sub
    Private Sub SearchEDV(ByVal result As ISH.Search.SearchResult, ByVal Parameter As List(Of ISH.Search.ISearchParameter))
        ' Skipped entirely unless the user may read Applixdaten, which leaves only SAP rows in the
        ' result.
        If ISH.PlugInLib.PlugInManager.Instance.SecurityProvider.GetInheritedSecPolicy("Applixdaten").AllowRead() = True Then
            ' Assets are linked to a person row through the logon id 'P' + PNR + '1'. The room
            ' comes from lrg_zimmer, or else from the person's room in that version. The where
            ' clause keeps only rows with an existing version whose Bestand is nonzero.
            Dim strSQL As String = "select applix_assets.lrg_rz_inf_nr as INVNR,applix_assets.BEZEICHNUNG as BEZ," & vbCrLf _
                & "lrg_zimmer,qrr.tuersnr,qrr.raumbuchnummer,qrr.rkv_id," & vbCrLf _
                & "lieg.wirtschaftskoerper as LIEGBEZ,obj.bez as OBJBEZ" & vbCrLf _
                & "from applix_assets" & vbCrLf _
                & "left join T_FM_BELEGPERS as db on applix_assets.logon_id = 'P' + db.PNR + '1'" & vbCrLf _
                & "left join T_FM_BELEGPERS_RAUM as dbr on db.VERSION_ID = dbr.VERSION_ID and dbr.RAUMNR = db.RAUMNR" & vbCrLf _
                & "left join T_FM_VERSION as ver on ver.ID = db.VERSION_ID" & vbCrLf _
                & "left join qrr_raum as qrr on isnull(lrg_zimmer,dbr.rkv_id) = qrr.rkv_id" & vbCrLf _
                & "left join t_liegenschaft as lieg on left(qrr.rkv_id,6)=lieg.liegid" & vbCrLf _
                & "left join t_objekt as obj on left(qrr.rkv_id,10)=obj.liegid + '-' + obj.objid" & vbCrLf _
                & "where (not ver.ID is null and ver.Bestand <> 0)" & vbCrLf

            For Each s As ISH.Search.ISearchParameter In Parameter
                Select Case s.Name
                    Case "INVNR"
                        s.SQLName = "LTrim(RTrim(lrg_rz_inf_nr))"
                    Case "BEZ"
                        s.SQLName = "LTrim(RTrim(Bezeichnung))"
                    Case "LIEGBEZ"
                        s.SQLName = "isnull(lieg.wirtschaftskoerper,'')"
                    Case "OBJBEZ"
                        s.SQLName = "isnull(obj.bez,'')"
                End Select
            Next

            Dim SQLWhere As String = GetSQLWhere(Parameter, True, AddressOf m_ds.GetNewParameter).Item1
            If SQLWhere<>String.Empty Then
                strSQL &= " AND " & SQLWhere & vbCrLf
            End If
            strSQL &= "order by lieg.wirtschaftskoerper,obj.bez,bezeichnung, lrg_rz_inf_nr"

            Dim dt As System.Data.DataTable = m_ds.RunQuery(strSQL)
            For i As Integer = dt.Rows.Count - 1 To 0 Step -1
                Dim rkv_id As String = ""
                ' Prefers the asset's own lrg_zimmer and falls back to the joined room's rkv_id,
                ' mirroring the isnull in the room join.
                If dt.Rows(i)("lrg_zimmer").ToString<>String.Empty Then
                    rkv_id = dt.Rows(i)("lrg_zimmer")
                Else
                    If dt.Rows(i)("rkv_id").ToString<>String.Empty Then
                        rkv_id = dt.Rows(i)("rkv_id")
                    End If
                End If
                If rkv_id.Length >= 10 Then
                    If Not ISH.PlugInLib.PlugInManager.Instance.SecurityProvider.GetInheritedSecPolicyProjectDependend("Applixdaten", rkv_id.Substring(0, 10)).AllowRead Then
                        dt.Rows.RemoveAt(i)
                    Else
                        Dim dr As DataRow = dt.Rows(i)
                        ' Every kept row gets the room link, because the 10-character check
                        ' already guarantees a room id.
                        Dim erge As New ISH.Search.SearchResultEntryForDataRow(dr, New ISH.Search.IAttachedBase() {New ISH.Search.RKVElement("Gehe zu Raum (" & dr("Tuersnr") & ")", rkv_id, ISH.Search.RKVElements.Raum)})
                        result.InsertResultEntry(erge, 0)
                    End If
                End If
            Next

        End If
    End Sub
End Class
