' The host start: GenericExtensions as the host creates it, the main menu announced, the
' settings menu holding what the user's rights allow.
Imports ISH.PlugInLib

Public Class StartTests

    Private Shared Function SettingsEntries(ByVal menu As MenuStrip) As String()
        Dim settings = menu.Items.OfType(Of ToolStripMenuItem).First(Function(i) i.Text = "Einstellungen")
        Return settings.DropDownItems.OfType(Of ToolStripMenuItem).Select(Function(i) i.Text).ToArray
    End Function

    Private Shared Sub Texts()
        For Each kv In {"ToolStripMenuItem$mnuSettings=Einstellungen", "ToolStripDropDownItem$mnuSysMeldungverw=Systemmeldungen verwalten",
                        "ToolStripDropDownItem$mnuSysMeldunganz=Systemmeldungen anzeigen", "ToolStripDropDownItem$mnuReportdesigner=Reportdesigner",
                        "ToolStripDropDownItem$mnuRaumbuchBericht=Raumbuch Bericht"}
            TestEnv.Exec(String.Format("INSERT INTO rkvview.t_resources VALUES ('GarlaRen.GenericExtensions.{0}', 'de-AT', '{1}')", kv.Split("="c)(0), kv.Split("="c)(1)))
        Next
    End Sub

    <Fact>
    Public Sub SettingsMenuFollowsTheUsersRights()
        TestEnv.Reset({"SystemMeldungen:rw", "ReportDesigner:rw"})
        Texts()
        TestEnv.StartGenericExtensions()
        Dim menu As MenuStrip = TestEnv.AnnounceMainMenu()

        Dim entries As String() = SettingsEntries(menu)
        Assert.Contains("Systemmeldungen verwalten", entries)
        Assert.Contains("Systemmeldungen anzeigen", entries)
        Assert.Contains("Reportdesigner", entries)
        Dim settings = menu.Items.OfType(Of ToolStripMenuItem).First(Function(i) i.Text = "Einstellungen")
        Assert.Equal(menu.Items.IndexOfKey("AnsichtToolStripMenuItem") + 1, menu.Items.IndexOf(settings))
    End Sub

    <Fact>
    Public Sub ReadOnlyRightsLeaveOutTheWriteEntries()
        TestEnv.Reset({"SystemMeldungen:r", "ReportDesigner:r"})
        Texts()
        TestEnv.StartGenericExtensions()
        Dim entries As String() = SettingsEntries(TestEnv.AnnounceMainMenu())
        Assert.DoesNotContain("Systemmeldungen verwalten", entries)
        Assert.Contains("Systemmeldungen anzeigen", entries)
        Assert.DoesNotContain("Reportdesigner", entries)
    End Sub

End Class
