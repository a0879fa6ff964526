' TEMPORARY: replaced by the real classes.
Public Class FSysMsgReminder
    Inherits Form
    Public Sub New(ByVal ds As ISH.XMLStructure.ISHDataSource)
    End Sub
End Class
Public Class DBLayerSYSMSG
    Public Shared Function SelectUserSysMsg(ByVal ds As ISH.XMLStructure.ISHDataSource, ByVal userId As Integer) As DataTable
        Return Nothing
    End Function
    Public Shared Function SelectUserSysMsgFromISH(ByVal ds As ISH.XMLStructure.ISHDataSource, ByVal userId As Integer) As DataTable
        Return Nothing
    End Function
    Public Shared Sub InsertUpdateSysMsg(ByVal ds As ISH.XMLStructure.ISHDataSource, ByVal row As DataRow)
    End Sub
End Class
Public Class FSelectNewUser
    Inherits Form
    Public Sub New(ByVal ds As ISH.XMLStructure.ISHDataSource, ByVal table As String, ByVal idColumn As String, ByVal columns As String, ByVal headers As String, ByVal sortColumn As String, ByVal kind As String)
    End Sub
    Public Property SelectedIds As String
End Class
