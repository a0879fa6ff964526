' The host start: GenericExtensions as the host creates it, the main menu announced, the
' settings menu holding what the user's rights allow.
Imports ISH.PlugInLib
Imports ISH.PlugInLib.Infrastructure

''' <summary>
''' Checks the settings menu that GenericExtensions adds to the announced main menu. Texts seeds
''' de-AT resource rows for the captions, so the entries are asserted by their texts. Each test
''' resets the rights, seeds the texts, starts the extensions and announces the menu, then reads the
''' Einstellungen entries. The broad-rights test also announces the menu a second time to confirm
''' that no entry repeats, and it checks where the menu sits among the top-level items.
''' </summary>
Public Class StartTests

    Private Shared Function SettingsEntries(ByVal menu As MenuStrip) As String()
        ' The settings menu is found by the caption that Texts seeds.
        Dim settings = menu.Items.OfType(Of ToolStripMenuItem).First(Function(i) i.Text = "Einstellungen")
        Return settings.DropDownItems.OfType(Of ToolStripMenuItem).Select(Function(i) i.Text).ToArray
    End Function

    Private Shared Sub Texts()
        For Each kv In {"ToolStripMenuItem$mnuSettings=Einstellungen", "ToolStripDropDownItem$mnuSysMeldungverw=Systemmeldungen verwalten",
                        "ToolStripDropDownItem$mnuSysMeldunganz=Systemmeldungen anzeigen", "ToolStripDropDownItem$mnuReportdesigner=Reportdesigner",
                        "ToolStripDropDownItem$mnuRaumbuchBericht=Raumbuch Bericht"}
            ' Each key, in the form Type$name, is stored under the GarlaRen.GenericExtensions
            ' prefix. The inventory-comparison entry gets no row, so its caption is checked only
            ' by its ending.
            TestEnv.Exec(String.Format("INSERT INTO rkvview.t_resources VALUES ('GarlaRen.GenericExtensions.{0}', 'de-AT', '{1}')", kv.Split("="c)(0), kv.Split("="c)(1)))
        Next
    End Sub

    <Fact>
    Public Sub SettingsMenuFollowsTheUsersRights()
        TestEnv.Reset({"SystemMeldungen:rw", "ReportDesigner:rw", "RaumbuchBericht:r", "VELDALIX_Raumliste_Inventarvergleich:rw"})
        Texts()
        TestEnv.StartGenericExtensions()
        Dim menu As MenuStrip = TestEnv.AnnounceMainMenu()
        ' a second announcement adds nothing
        PlugInManager.Instance.RegisterExtensionPoint(ExtensionPoints.RKVView_MainMenu, menu)

        Dim entries As String() = SettingsEntries(menu)
        ' The list equals its distinct form, so no caption appears twice after the second
        ' registration.
        Assert.Equal(entries.Distinct, entries)
        Assert.Contains("Systemmeldungen verwalten", entries)
        Assert.Contains("Systemmeldungen anzeigen", entries)
        Assert.Contains("Reportdesigner", entries)
        Assert.Contains("Raumbuch Bericht", entries)
        Assert.Contains(entries, Function(t) t.EndsWith("mnuVELDALIXInventarVergl"))
        Dim settings = menu.Items.OfType(Of ToolStripMenuItem).First(Function(i) i.Text = "Einstellungen")
        ' Einstellungen is placed directly after AnsichtToolStripMenuItem.
        Assert.Equal(menu.Items.IndexOfKey("AnsichtToolStripMenuItem") + 1, menu.Items.IndexOf(settings))
    End Sub

    <Fact>
    Public Sub ReadOnlyRightsLeaveOutTheWriteEntries()
        TestEnv.Reset({"SystemMeldungen:r", "ReportDesigner:r"})
        Texts()
        TestEnv.StartGenericExtensions()
        Dim entries As String() = SettingsEntries(TestEnv.AnnounceMainMenu())
        ' Read access alone keeps the display entry but drops the management and designer entries.
        Assert.DoesNotContain("Systemmeldungen verwalten", entries)
        Assert.Contains("Systemmeldungen anzeigen", entries)
        Assert.DoesNotContain("Reportdesigner", entries)
        ' without read on the Raumbuch report and read and write on the inventory comparison
        Assert.DoesNotContain("Raumbuch Bericht", entries)
        Assert.DoesNotContain(entries, Function(t) t.Contains("VELDALIX"))
    End Sub

End Class
