' DWG changes review: the view model on plan transfers and changes the test loads.
Imports System.ComponentModel
Imports System.Reflection
Imports ISH.XMLStructure

''' <summary>
''' Every test builds its view model on the rows Start writes: two transfers and four changes, so
''' each expected value traces back to them.
''' </summary>
Public Class DwgChangesTests

    ''' <summary>Two transfers (2 newer than 1) and their changes.</summary>
    Private Shared Function Start() As ISHDataSource
        TestEnv.Reset({})
        TestEnv.Exec("INSERT INTO rkvview.t_plan_uebernahme (autoid, crdat, plan) VALUES (1, '2024-03-04', 'EG.dwg'), (2, '2024-04-11', 'OG1.dwg')")
        ' Transfer 1 gets only R1, and transfer 2 gets R2, R3 and R4 with two users and two
        ' sources among them. A doubled quote inside the SQL literal stores one apostrophe.
        TestEnv.Exec("INSERT INTO rkvview.t_plan_changes (uebernahme_id, rkv_id, ueb_user, source, date_ueb, area_new) VALUES " &
                     "(1, 'R1', 'mhuber', 'AutoCAD', '2024-03-04', true), " &
                     "(2, 'R2', 'd''Angelo', 'IFC', '2024-04-11', false), (2, 'R3', 'mhuber', 'IFC', '2024-04-11', true), (2, 'R4', 'd''Angelo', 'AutoCAD', '2024-04-11', false)")
        Return XMLProject.ActiveProject.DefaultDataSource
    End Function

    Private Shared Function Ids(ByVal dv As DataView, ByVal col As String) As String()
        ' Values come out in the view's current order, so the assertions check sorting too.
        ' Convert.ToString turns DBNull into an empty string, where CStr would throw.
        Return dv.Cast(Of DataRowView).Select(Function(r) Convert.ToString(r(col))).ToArray
    End Function

    Private Shared Function Entries(ByVal dt As DataTable) As String()
        ' Joins the first two columns as key=value, so the placeholder row reads "-1=keine
        ' Auswahl".
        Return dt.Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0) & "=" & r(1))).ToArray
    End Function

    ''' <summary>Runs the action and answers each message box it shows; returns their texts.</summary>
    Private Shared Function Messages(ByVal action As Action) As List(Of String)
        Dim texts As New List(Of String)
        ' A Windows Forms timer ticks only while a message loop runs, here the modal loop of a
        ' shown box, so the forms are checked every 50 ms while the action blocks. The Using ends
        ' the ticks afterwards.
        Using t As New System.Windows.Forms.Timer With {.Interval = 50}
            AddHandler t.Tick, Sub()
                                   ' The forms are copied to an array first, so the loop walks a
                                   ' fixed list even if a form closes meanwhile.
                                   For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray
                                       ' Only forms with a private instance field named
                                       ' msgbox_text count as message boxes; any other form is
                                       ' left open.
                                       Dim fld = f.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                                       If fld IsNot Nothing Then
                                           texts.Add(CStr(fld.GetValue(f)))
                                           ' Setting DialogResult ends the modal box with OK,
                                           ' which lets the action go on.
                                           f.DialogResult = DialogResult.OK
                                       End If
                                   Next
                               End Sub
            t.Start()
            action()
        End Using
        Return texts
    End Function

    <Fact>
    Public Sub MenuButtonFollowsTheSetting()
        ' Each pass resets with the setting and starts the extensions again, so the menu is
        ' rebuilt from that value.
        For Each shown As Boolean In {True, False}
            TestEnv.Reset({}, "RKVView.Core.ShowDWGChanges = " & shown.ToString)
            TestEnv.StartGenericExtensions()
            Dim texts = TestEnv.AnnounceMainMenu().Items.Cast(Of ToolStripItem).Select(Function(i) i.Text)
            Assert.Equal(shown, texts.Contains("Übernahme-Änderungen"))
        Next
    End Sub

    <Fact>
    Public Sub TransferListLoadsNewestFirst()
        Dim vm As New GarlaRen.DwgChangesViewModel(Start())
        ' Transfer 2 has the later crdat, so newest first puts "2" before "1".
        Assert.Equal({"2", "1"}, Ids(vm.PlanUebernahme, "AUTOID"))
        ' Changes load only once a transfer is selected; until then the room-id filter holds just
        ' its placeholder.
        Assert.Null(vm.Chaenges)
        Assert.Equal({"-1=keine Auswahl"}, Entries(vm.RKVIDS))
    End Sub

    <Fact>
    Public Sub SelectingATransferLoadsItsChangesAndFilterLists()
        Dim vm As New GarlaRen.DwgChangesViewModel(Start())
        Dim raised As New List(Of String)
        ' The names are recorded in order, so the check proves the selected-transfer notice comes
        ' last.
        AddHandler vm.PropertyChanged, Sub(s, e) raised.Add(e.PropertyName)
        vm.SelectedPlanUebernahme = vm.PlanUebernahme(0)
        Assert.Equal({"Chaenges", "RKVIDS", "BenutzerValues", "SourceValues", "SelectedPlanUebernahme"}, raised)
        Assert.Equal({"R2", "R3", "R4"}, Ids(vm.Chaenges, "RKV_ID"))
        ' Each filter list starts with the placeholder -1 and keys its distinct values from 0. The
        ' expected sources put IFC first, so that list is not sorted alphabetically.
        Assert.Equal({"-1=keine Auswahl", "0=R2", "1=R3", "2=R4"}, Entries(vm.RKVIDS))
        Assert.Equal({"-1=keine Auswahl", "0=d'Angelo", "1=mhuber"}, Entries(vm.BenutzerValues))
        Assert.Equal({"-1=keine Auswahl", "0=IFC", "1=AutoCAD"}, Entries(vm.SourceValues))
    End Sub

    <Fact>
    Public Sub ReleaseMarksTheSelectedTransfer()
        Dim vm As New GarlaRen.DwgChangesViewModel(Start())
        ' The command can run without a selection; it then only shows the no-selection text and
        ' writes nothing.
        Assert.True(vm.ReleaseCommand.CanExecute(Nothing))
        Assert.Equal({"Es wurde keine Planübernahme ausgewählt!"}, Messages(Sub() vm.ReleaseCommand.Execute(Nothing)))
        Assert.Equal(0, TestEnv.Query("SELECT * FROM rkvview.t_plan_uebernahme WHERE freigegeben IS NOT NULL").Rows.Count)

        ' With newest first, index 1 is transfer 1.
        vm.SelectedPlanUebernahme = vm.PlanUebernahme(1)
        Assert.Equal({"Planübernahme freigegeben!"}, Messages(Sub() vm.ReleaseCommand.Execute(Nothing)))
        Assert.Equal({"1"}, Ids(TestEnv.Query("SELECT autoid FROM rkvview.t_plan_uebernahme WHERE freigegeben IS NOT NULL").DefaultView, "autoid"))
    End Sub

    <Fact>
    Public Sub ReloadKeepsTheSelectionByAutoId()
        Dim vm As New GarlaRen.DwgChangesViewModel(Start())
        vm.SelectedPlanUebernahme = vm.PlanUebernahme(1)
        ' The third transfer and the change R5 are written behind the view model's back, so only a
        ' reload can show them.
        TestEnv.Exec("INSERT INTO rkvview.t_plan_uebernahme (autoid, crdat, plan) VALUES (3, '2024-05-02', 'OG2.dwg')")
        TestEnv.Exec("INSERT INTO rkvview.t_plan_changes (uebernahme_id, rkv_id, ueb_user, source) VALUES (1, 'R5', 'akern', 'IFC')")
        Assert.True(vm.ReloadCommand.CanExecute(Nothing))
        vm.ReloadCommand.Execute(Nothing)
        ' The new transfer is newest and moves transfer 1 from index 1 to 2. Its staying selected
        ' shows the selection is found again by AUTOID, not by position.
        Assert.Equal(3, vm.PlanUebernahme.Count)
        Assert.Equal(1, CInt(vm.SelectedPlanUebernahme("AUTOID")))
        Assert.Equal({"R1", "R5"}, Ids(vm.Chaenges, "RKV_ID"))
    End Sub

End Class
