''' <summary>
''' Holds the localisation keys for menu items and tool-strip labels as constants. Each key
''' follows "GarlaRen.GenericExtensions.&lt;ControlType&gt;$&lt;controlName&gt;". In the
''' constant name, a double underscore stands where the key has "$". The regions group the keys
''' by the source file whose control uses them.
''' </summary>
Public Class LocalizationGenericExtension
#Region "SourceCodeControls\FMProjectView.vb"
    Public Const ToolStripDropDownItem__mnuReportdesigner As String = "GarlaRen.GenericExtensions.ToolStripDropDownItem$mnuReportdesigner"
    Public Const ToolStripDropDownItem__mnuSysMeldunganz As String = "GarlaRen.GenericExtensions.ToolStripDropDownItem$mnuSysMeldunganz"
    Public Const ToolStripDropDownItem__mnuSysMeldungverw As String = "GarlaRen.GenericExtensions.ToolStripDropDownItem$mnuSysMeldungverw"
#End Region
    #Region "SourceCodeControls\MainForm.vb"
    Public Const ToolStripLabel__tlblCustomerInfo As String = "GarlaRen.GenericExtensions.ToolStripLabel$tlblCustomerInfo"
    Public Const ToolStripLabel__tlblUserInfo As String = "GarlaRen.GenericExtensions.ToolStripLabel$tlblUserInfo"
    Public Const ToolStripMenuItem__mnuSettings As String = "GarlaRen.GenericExtensions.ToolStripMenuItem$mnuSettings"
#End Region

    #Region "CrystallReports\MainPlugIn.vb"
    Public Const ToolStripDropDownItem__mnuRaumbuchBericht As String = "GarlaRen.GenericExtensions.ToolStripDropDownItem$mnuRaumbuchBericht"
    Public Const ToolStripDropDownItem__mnuVELDALIXInventarVergl As String = "GarlaRen.GenericExtensions.ToolStripDropDownItem$mnuVELDALIXInventarVergl"
    Public Const ToolStripDropDownItem__mnuVELDALIXRaumliste As String = "GarlaRen.GenericExtensions.ToolStripDropDownItem$mnuVELDALIXRaumliste"
#End Region
End Class
