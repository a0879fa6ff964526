Imports ISH.XMLStructure
Imports ISH.PlugInLib

''' <summary>
''' Shows the current user's active system messages, newest first. Users with read or write
''' rights on the system messages get them through users, groups and DOX groups, all others
''' through users and groups only.
''' </summary>
Public Class FSysMsgReminder

    Private m_ds As ISHDataSource

    Public Sub New(ByVal ds As ISHDataSource)
        InitializeComponent()

        m_ds = ds

    End Sub

    Private Sub FSysMsgReminder_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        dgMsg.AutoGenerateColumns = False
        FillList()
    End Sub

    Private Sub FillList()
        Dim userId As Integer = PlugInManager.Instance.SecurityProvider.CurrentUser.ID
        Dim secPolicy As Secure.Interface.SecurityPolicy = PlugInManager.Instance.SecurityProvider.GetInheritedSecPolicy(GenericExtensions.ProvidedName_SysMsg)
        Dim dt As DataTable
        If secPolicy.AllowWrite OrElse secPolicy.AllowRead Then
            dt = DBLayerSYSMSG.SelectUserSysMsg(m_ds, userId)
        Else
            dt = DBLayerSYSMSG.SelectUserSysMsgFromISH(m_ds, userId)
        End If
        dgMsg.DataSource = dt
    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Close()
    End Sub
End Class
