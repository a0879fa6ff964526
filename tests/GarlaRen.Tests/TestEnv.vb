' Test helpers: a fresh host start (settings, plug-in manager, drawing) on the stand-in database,
' and rows that each test loads itself.
Imports ISH
Imports ISH.PlugInLib
Imports ISH.PlugInLib.Infrastructure
Imports ISH.XMLStructure
Imports ISH.XMLStructure.XMLDocument

Public Module TestEnv
    ''' <summary>The test database: GARLAREN_DB names it, as for stubs/db/setup.sh.</summary>
    Public ReadOnly Property ConnectionString As String = "Host=127.0.0.1;Port=5432;Username=garlaren;Password=garlaren;Database=" & If(Environment.GetEnvironmentVariable("GARLAREN_DB"), "garlaren")

    Public ReadOnly Property Dir As String = IO.Path.Combine(IO.Path.GetTempPath(), "garlaren-tests-" & If(Environment.GetEnvironmentVariable("GARLAREN_DB"), "garlaren"))

    ''' <summary>
    ''' A fresh start: empty tables, the demo user (ixUser 1) with the given rights
    ''' ("Policy:rw", "Policy:r", "Policy:r@project"), the settings given as key=value, a new
    ''' plug-in manager and no drawing.
    ''' </summary>
    Public Sub Reset(ByVal rights As String(), ParamArray settings As String())
        If IO.Directory.Exists(Dir) Then IO.Directory.Delete(Dir, True)
        IO.Directory.CreateDirectory(Dir)
        Dim file As String = IO.Path.Combine(Dir, "test.settings")
        IO.File.WriteAllLines(file, {"RKVView.Database.ConnectionString = " & ConnectionString, "RKVView.Security.UserId = 1"}.Concat(settings))
        PropertyService.Load(file)
        PlugInManager.Reset()
        PlugInManager.AppDataPath = IO.Path.Combine(Dir, "AppData")
        PlugInManager.ReportsPath = IO.Path.Combine(Dir, "Reports")
        XMLProject.ActiveProject = Nothing
        XMLDoc.CurrentXMLDoc = Nothing
        Exec("DO $$ DECLARE t text; BEGIN SELECT string_agg(format('%I.%I', schemaname, tablename), ',') INTO t FROM pg_tables WHERE schemaname NOT IN ('pg_catalog','information_schema'); IF t IS NOT NULL THEN EXECUTE 'TRUNCATE ' || t || ' RESTART IDENTITY CASCADE'; END IF; END $$")
        Exec("INSERT INTO ixuser (id, name, email) VALUES (1, 'Test Benutzer', 'test@example.org')")
        For Each r As String In rights
            Dim policy As String = r.Substring(0, r.IndexOf(":"))
            Dim rest As String = r.Substring(r.IndexOf(":") + 1)
            Dim project As String = If(rest.Contains("@"), "'" & rest.Substring(rest.IndexOf("@") + 1) & "'", "NULL")
            Dim access As String = If(rest.Contains("@"), rest.Substring(0, rest.IndexOf("@")), rest)
            Exec(String.Format("INSERT INTO rkvview.t_rights (user_id, policy, project, allow_read, allow_write, group_level) VALUES (1, '{0}', {1}, {2}, {3}, 100)", policy, project, access.Contains("r"), access.Contains("w")))
        Next
    End Sub

    ''' <summary>Runs SQL on the test database.</summary>
    Public Sub Exec(ByVal sql As String)
        Using c As New Npgsql.NpgsqlConnection(ConnectionString)
            c.Open()
            Using cmd As New Npgsql.NpgsqlCommand(sql, c)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>Reads rows from the test database.</summary>
    Public Function Query(ByVal sql As String) As DataTable
        Using c As New Npgsql.NpgsqlConnection(ConnectionString)
            c.Open()
            Using cmd As New Npgsql.NpgsqlCommand(sql, c), r = cmd.ExecuteReader
                Dim dt As New DataTable
                dt.Load(r)
                Return dt
            End Using
        End Using
    End Function

    ''' <summary>Creates GenericExtensions as the host does and hands it the manager.</summary>
    Public Function StartGenericExtensions() As GarlaRen.GenericExtensions
        Dim ext As New GarlaRen.GenericExtensions
        ext.PlugInManager = PlugInManager.Instance
        PlugInManager.Instance.PlugIns.Add(ext)
        Return ext
    End Function

    ''' <summary>Announces the main menu (with the host's Ansicht entry) and returns it.</summary>
    Public Function AnnounceMainMenu() As MenuStrip
        Dim menu As New MenuStrip
        menu.Items.Add(New ToolStripMenuItem("Ansicht") With {.Name = "AnsichtToolStripMenuItem"})
        PlugInManager.Instance.RegisterExtensionPoint(ExtensionPoints.RKVView_MainMenu, menu)
        Return menu
    End Function

    ''' <summary>Writes a drawing file of rooms (RKV id, name, theme values "Name=Value;...") and opens it.</summary>
    Public Function OpenDrawing(ParamArray rooms As String()) As XMLDoc
        Dim x As New Xml.Linq.XElement("Drawing")
        For Each r As String In rooms
            Dim parts As String() = r.Split("|"c)
            Dim e As New Xml.Linq.XElement("Element", New Xml.Linq.XAttribute("RKVId", parts(0)), New Xml.Linq.XAttribute("GewerkID", 49), New Xml.Linq.XAttribute("Name", parts(1)))
            For Each p As String In {"0 0", "4 0", "4 3", "0 3"}
                e.Add(New Xml.Linq.XElement("Point", New Xml.Linq.XAttribute("X", p.Split(" "c)(0)), New Xml.Linq.XAttribute("Y", p.Split(" "c)(1))))
            Next
            If parts.Length > 2 Then
                For Each v As String In parts(2).Split(";"c).Where(Function(s) s.Contains("="))
                    e.Add(New Xml.Linq.XElement("Value", New Xml.Linq.XAttribute("Name", v.Split("="c)(0)), v.Split("="c)(1)))
                Next
            End If
            x.Add(e)
        Next
        Dim file As String = IO.Path.Combine(Dir, "test.rkvv")
        x.Save(file)
        Dim doc As XMLDoc = XMLDoc.Load(file)
        XMLDoc.CurrentXMLDoc = doc
        Return doc
    End Function
End Module
