' System messages as GenericExtensions offers them: managing them in FSysMsgList (recipients
' through FSelectNewUser) and the reminder of the user's active messages.
Imports GarlaRen

''' <summary>
''' Dispose closes every open form, so a dialog left open by a failed test cannot be matched by the
''' next test's WhenShown.
''' </summary>
Public Class SysMsgTests
    Implements IDisposable

    ''' <summary>Runs the action on the first visible form that matches, once it is shown (for modal dialogs).</summary>
    Private Shared Sub WhenShown(ByVal match As Func(Of Form, Boolean), ByVal action As Action(Of Form))
        ' Must be called before the click that opens the modal form, since that click blocks until
        ' the form closes; nested calls register the next handler before the inner click.
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   Dim f As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(x) x.Visible AndAlso match(x))
                                   If f Is Nothing Then Return
                                   timer.Stop()
                                   timer.Dispose()
                                   action(f)
                               End Sub
        timer.Start()
    End Sub

    Private Shared Function Grid(ByVal f As Form, ByVal name As String) As DataGridView
        Return CType(f.Controls.Find(name, True)(0), DataGridView)
    End Function

    ''' <summary>Clicks a cell (CellClick) or its content (CellContentClick) as the user does.</summary>
    Private Shared Sub ClickCell(ByVal g As DataGridView, ByVal column As String, ByVal row As Integer, Optional ByVal handler As String = "OnCellClick")
        ' DataGridView gives no public way to raise these events, so the protected OnCellClick or
        ' OnCellContentClick is invoked by reflection with the column's index and the given row.
        GetType(DataGridView).GetMethod(handler, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(g, {New DataGridViewCellEventArgs(g.Columns(column).Index, row)})
    End Sub

    Private Shared Sub Click(ByVal f As Form, ByVal button As String)
        CType(f.Controls.Find(button, True)(0), Button).PerformClick()
    End Sub

    Private Shared Function SettingsEntry(ByVal menu As MenuStrip, ByVal key As String) As ToolStripItem
        Dim settings = menu.Items.OfType(Of ToolStripMenuItem).First(Function(i) i.Text.EndsWith("mnuSettings"))
        ' No resource rows are loaded in these tests, so entries are found by a text ending in the
        ' control name rather than by a translated text.
        Return settings.DropDownItems.OfType(Of ToolStripMenuItem).First(Function(i) i.Text.EndsWith(key))
    End Function

    Private Shared Function ShownSubjects() As String
        ' Single requires exactly one visible reminder form.
        Dim f As Form = Application.OpenForms.OfType(Of FSysMsgReminder).Single(Function(x) x.Visible)
        Return String.Join(",", From r As DataGridViewRow In Grid(f, "dgMsg").Rows Select r.Cells("colSubject").Value)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' ToArray copies the collection first, because closing a form removes it from OpenForms
        ' during the loop.
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray
            f.Close()
        Next
    End Sub

    ''' <summary>User 2 and an old message from user 2 to user 2.</summary>
    Private Shared Sub OldMessage()
        TestEnv.Exec("INSERT INTO ixuser (id, name) VALUES (2, 'Erika Mustermann')")
        ' State 10 is an active message (the tests expect 20 after ticking deleted); users holds
        ' recipient ids as a comma-separated text.
        TestEnv.Exec("INSERT INTO t_fm_sysmsg (subject, from_user, start_date, state, users, cruid, crdat, chuid, chdat) VALUES ('Alt', 2, '2020-01-01', 10, '2', 2, '2020-01-01', 2, '2020-01-01')")
    End Sub

    <Fact>
    Public Sub ManageSavesNewAndEditedMessages()
        TestEnv.Reset({"SystemMeldungen:rw"})
        OldMessage()
        TestEnv.StartGenericExtensions()
        Dim menu As MenuStrip = TestEnv.AnnounceMainMenu()
        Dim sender As Object = Nothing, listed As String = Nothing
        WhenShown(Function(f) TypeOf f Is FSysMsgList,
                  Sub(f)
                      Dim g As DataGridView = Grid(f, "dgMsg")
                      Dim dt As DataTable = CType(g.DataSource, DataTable)
                      ' The list shows the sender's name, looked up from from_user 2.
                      sender = dt.Rows(0)("FromUserName")
                      ' the old message: new subject, ticked as deleted
                      dt.Rows(0)("SUBJECT") = "Alt geändert"
                      ' The current cell is set first so the content click toggles that cell, and
                      ' EndEdit then commits the tick to the DataTable.
                      g.CurrentCell = g.Rows(0).Cells("colDeleted")
                      ClickCell(g, "colDeleted", 0, "OnCellContentClick")
                      g.EndEdit()
                      ' a new message for user 2, chosen in the user dialog
                      Dim r As DataRow = dt.NewRow
                      r("SUBJECT") = "Neu"
                      dt.Rows.Add(r)
                      ' The grid row is found through its bound DataRow instead of assuming the
                      ' new row is last.
                      Dim index As Integer = g.Rows.Cast(Of DataGridViewRow).First(Function(x) TypeOf x.DataBoundItem Is DataRowView AndAlso CType(x.DataBoundItem, DataRowView).Row Is r).Index
                      WhenShown(Function(d) TypeOf d Is FSelectNewUser,
                                Sub(d)
                                    Dim users As DataGridView = Grid(d, "dgList")
                                    listed = String.Join(",", From x As DataGridViewRow In users.Rows Select x.Cells("colName").Value)
                                    users.Rows.Cast(Of DataGridViewRow).First(Function(x) x.Cells("colName").Value = "Erika Mustermann").Cells("colSelect").Value = True
                                    Click(d, "cmdOK")
                                End Sub)
                      ' Clicking the recipients cell opens FSelectNewUser modally, which is why
                      ' its WhenShown handler is set first.
                      ClickCell(g, "colUsers", index)
                      Click(f, "cmdOK")
                  End Sub)
        ' The entry opens FSysMsgList modally, so the asserts below run only after the handlers
        ' have closed it.
        SettingsEntry(menu, "mnuSysMeldungverw").PerformClick()

        Assert.Equal("Erika Mustermann", sender)
        ' The user dialog lists both users sorted by name.
        Assert.Equal("Erika Mustermann,Test Benutzer", listed)
        Dim rows As DataTable = TestEnv.Query("SELECT * FROM t_fm_sysmsg ORDER BY id")
        Assert.Equal(2, rows.Rows.Count)
        Dim old As DataRow = rows.Rows(0), added As DataRow = rows.Rows(1)
        ' Edited message: state 20 for deleted, sender and creator stay user 2, and the changer
        ' becomes the current user 1.
        Assert.Equal({"Alt geändert", "20", "2", "2", "1"}, {old("subject"), old("state"), old("from_user"), old("cruid"), old("chuid")}.Select(Function(v) v.ToString))
        Assert.True(CDate(old("chdat")) > Now.AddMinutes(-1))
        ' New message: state 10, sent by and created by the current user 1, addressed to "2".
        Assert.Equal({"Neu", "10", "1", "2", "1", "1"}, {added("subject"), added("state"), added("from_user"), added("users"), added("cruid"), added("chuid")}.Select(Function(v) v.ToString))
        Assert.True(IsDBNull(added("groups")) AndAlso IsDBNull(added("doxgroups")))
        Assert.True(CDate(added("start_date")) > Now.AddMinutes(-1) AndAlso CDate(added("crdat")) > Now.AddMinutes(-1))
    End Sub

    <Fact>
    Public Sub MessageWithoutRecipientIsRefused()
        TestEnv.Reset({"SystemMeldungen:rw"})
        OldMessage()
        TestEnv.StartGenericExtensions()
        Dim menu As MenuStrip = TestEnv.AnnounceMainMenu()
        Dim preset As Object = Nothing, users As Object = Nothing, refusal As String = Nothing, stillOpen As Boolean
        WhenShown(Function(f) TypeOf f Is FSysMsgList,
                  Sub(f)
                      Dim g As DataGridView = Grid(f, "dgMsg")
                      ' untick the only recipient of the old message
                      WhenShown(Function(d) TypeOf d Is FSelectNewUser,
                                Sub(d)
                                    ' The recipient comes preset as ticked because the message's
                                    ' users column holds "2".
                                    Dim row As DataGridViewRow = Grid(d, "dgList").Rows.Cast(Of DataGridViewRow).First(Function(x) x.Cells("colName").Value = "Erika Mustermann")
                                    preset = row.Cells("colSelect").Value
                                    row.Cells("colSelect").Value = False
                                    Click(d, "cmdOK")
                                End Sub)
                      ClickCell(g, "colUsers", 0)
                      ' Unticking the only recipient leaves USERS as DBNull.
                      users = CType(g.DataSource, DataTable).Rows(0)("USERS")
                      ' Any other form appearing here is the message box that refuses the save.
                      WhenShown(Function(m) Not TypeOf m Is FSysMsgList AndAlso Not TypeOf m Is FSysMsgReminder,
                                Sub(m)
                                    refusal = m.Text
                                    m.Close()
                                End Sub)
                      Click(f, "cmdOK")
                      ' The refusal keeps the list open, so it is still visible after OK.
                      stillOpen = f.Visible
                      ' Cancel closes without saving, so the table keeps users "2".
                      Click(f, "cmdCancel")
                  End Sub)
        SettingsEntry(menu, "mnuSysMeldungverw").PerformClick()

        Assert.Equal(True, preset)
        Assert.Equal(DBNull.Value, users)
        Assert.Equal("Systemmeldungen...", refusal)
        Assert.True(stillOpen)
        Assert.Equal("2", TestEnv.Query("SELECT users FROM t_fm_sysmsg").Rows(0)(0))
    End Sub

    ''' <summary>
    ''' User 1 in group 3 and DOX group 7; six messages of which the first three are active and
    ''' addressed to him (directly, through the group, through the DOX group).
    ''' </summary>
    Private Shared Sub Messages()
        ' User 2 is the sender of all six messages.
        TestEnv.Exec("INSERT INTO ixuser (id, name) VALUES (2, 'Erika Mustermann')")
        TestEnv.Exec("INSERT INTO ixusergroup (user_id, group_id) VALUES (1, 3)")
        TestEnv.Exec("INSERT INTO torterio_dox.groupusers (group_id, user_id) VALUES (7, 1)")
        ' subject, hours before now, USERS, GROUPS, DOXGROUPS, STATE
        For Each m As String In {"'Direkt', 1, '4,1', NULL, NULL, 10", "'Gruppe', 2, NULL, '3', NULL, 10", "'DOX', 3, NULL, NULL, '7', 10",
                                 "'Andere', 1, '11', '33', '17', 10", "'Gelöscht', 1, '1', NULL, NULL, 20", "'Künftig', -24, '1', NULL, NULL, 10"}
            ' Each tuple is turned into a row by a VALUES subquery; a negative hour count such as
            ' -24 puts the start date 24 hours in the future.
            TestEnv.Exec("INSERT INTO t_fm_sysmsg (subject, start_date, users, groups, doxgroups, state, from_user) SELECT s, localtimestamp - interval '1 hour' * h, u, g, d, st, 2 FROM (VALUES (" & m & ")) AS v (s, h, u, g, d, st)")
        Next
    End Sub

    <Fact>
    Public Sub ReminderShowsTheActiveMessagesAddressedToTheUser()
        ' A read right is enough; the reminder shows as soon as the main menu is announced,
        ' without a click.
        TestEnv.Reset({"SystemMeldungen:r"})
        Messages()
        TestEnv.StartGenericExtensions()
        Dim menu As MenuStrip = TestEnv.AnnounceMainMenu()
        ' Direct, group and DOX messages started 1, 2 and 3 hours ago, so the newest comes first;
        ' the message with '11', '33', '17' is left out although those contain 1, 3 and 7, so
        ' recipients match by whole entry, and the deleted (state 20) and future ones are left out
        ' too.
        Assert.Equal("Direkt,Gruppe,DOX", ShownSubjects())
        Dim f As Form = Application.OpenForms.OfType(Of FSysMsgReminder).Single
        ' The sender column shows the name of user 2.
        Assert.Equal("Erika Mustermann", Grid(f, "dgMsg").Rows(0).Cells("colFromUser").Value)

        ' closed, it opens again from the view entry
        Click(f, "cmdClose")
        ' The view entry opens the reminder again after it was closed.
        SettingsEntry(menu, "mnuSysMeldunganz").PerformClick()
        Assert.Equal("Direkt,Gruppe,DOX", ShownSubjects())
    End Sub

    <Fact>
    Public Sub WithoutRightsTheReminderLeavesOutDoxGroups()
        TestEnv.Reset({})
        Messages()
        TestEnv.StartGenericExtensions()
        TestEnv.AnnounceMainMenu()
        ' Without rights only the direct and group messages remain; the DOX group message is left
        ' out.
        Assert.Equal("Direkt,Gruppe", ShownSubjects())
    End Sub
End Class
