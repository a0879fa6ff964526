' Stand-in for the host framework's security provider (Secure.Interface and the provider behind
' it), which is not to be had. The current user is the ixUser row whose ID the setting
' RKVView.Security.UserId names; rights come from the table rkvview.t_rights
' (user_id, policy, project, allow_read, allow_write, group_level): no row means no rights, a row
' without project applies everywhere, a row with a project applies to the ids starting with it
' and there decides in place of the rows with a shorter or no project (the most specific rows win).
Imports ISH.XMLStructure

Namespace Secure.Interface

    Public Interface IUser
        ReadOnly Property ID As Integer
        ReadOnly Property Name As String
        ReadOnly Property EMail As String
    End Interface

    Public Interface ISecurityPolicy
        ReadOnly Property Name As String
        ReadOnly Property AllowRead As Boolean
        ReadOnly Property AllowWrite As Boolean
        ReadOnly Property GroupLevel As Integer
    End Interface

    Public Class User
        Implements IUser
        Public ReadOnly Property ID As Integer Implements IUser.ID
        Public ReadOnly Property Name As String Implements IUser.Name
        Public ReadOnly Property EMail As String Implements IUser.EMail
        Public Sub New(ByVal id As Integer, ByVal name As String, ByVal email As String)
            Me.ID = id
            Me.Name = name
            Me.EMail = email
        End Sub
    End Class

    Public Class SecurityPolicy
        Implements ISecurityPolicy
        Public ReadOnly Property Name As String Implements ISecurityPolicy.Name
        Public ReadOnly Property AllowRead As Boolean Implements ISecurityPolicy.AllowRead
        Public ReadOnly Property AllowWrite As Boolean Implements ISecurityPolicy.AllowWrite
        Public ReadOnly Property GroupLevel As Integer Implements ISecurityPolicy.GroupLevel
        Public Sub New(ByVal name As String, ByVal allowRead As Boolean, ByVal allowWrite As Boolean, ByVal groupLevel As Integer)
            Me.Name = name
            Me.AllowRead = allowRead
            Me.AllowWrite = allowWrite
            Me.GroupLevel = groupLevel
        End Sub
        Public Overrides Function ToString() As String
            Return String.Format("{0}: read={1}, write={2}", Name, AllowRead, AllowWrite)
        End Function
    End Class

End Namespace

Namespace ISH.Security

    Public Class SecurityProvider
        Private m_User As Secure.Interface.IUser
        Private m_UserLoaded As Boolean
        Private ReadOnly m_UserLock As New Object

        Private ReadOnly Property DataSource As ISHDataSource
            Get
                Return XMLProject.ActiveProject.DefaultDataSource
            End Get
        End Property

        Public ReadOnly Property CurrentUser As Secure.Interface.IUser
            Get
                ' the publishers ask from several worker threads at once: one loads, the others wait
                SyncLock m_UserLock
                    If Not m_UserLoaded Then
                        m_UserLoaded = True
                        Dim id As Integer = PropertyService.Get(Of Integer)("RKVView.Security.UserId", 0)
                        Dim ds As ISHDataSource = DataSource
                        Dim dt As DataTable = ds.RunQuery("select ID, Name, EMail from ixUser where ID = @id", {ds.GetNewParameter("@id", id)})
                        If dt IsNot Nothing AndAlso dt.Rows.Count = 1 Then
                            Dim r As DataRow = dt.Rows(0)
                            m_User = New Secure.Interface.User(CInt(r("ID")), Convert.ToString(r("Name")), Convert.ToString(r("EMail")))
                        End If
                    End If
                    Return m_User
                End SyncLock
            End Get
        End Property

        Private Function Rows(ByVal name As String) As DataTable
            If CurrentUser Is Nothing Then Return Nothing
            Dim ds As ISHDataSource = DataSource
            Return ds.RunQuery("select project, allow_read, allow_write, group_level from rkvview.t_rights where user_id = @uid and policy = @policy",
                               {ds.GetNewParameter("@uid", CurrentUser.ID), ds.GetNewParameter("@policy", name)})
        End Function

        ''' <summary>The rights on name that hold everywhere (rows without project).</summary>
        Public Function GetInheritedSecPolicy(ByVal name As String) As Secure.Interface.SecurityPolicy
            Return Resolve(name, Rows(name), Nothing)
        End Function

        ''' <summary>The rights on name for one id: rows without project, or whose project starts the id.</summary>
        Public Function GetInheritedSecPolicyProjectDependend(ByVal name As String, ByVal id As String) As Secure.Interface.SecurityPolicy
            Return Resolve(name, Rows(name), id)
        End Function

        ''' <summary>The rights on name that hold for every one of the ids.</summary>
        Public Function GetInheritedSecPolicyProjectDependend(ByVal name As String, ByVal ids() As String) As Secure.Interface.SecurityPolicy
            Dim dt As DataTable = Rows(name)
            If ids Is Nothing OrElse ids.Length = 0 Then Return Resolve(name, dt, Nothing)
            Dim read As Boolean = True, write As Boolean = True, level As Integer = Integer.MaxValue
            For Each id As String In ids
                Dim p As Secure.Interface.SecurityPolicy = Resolve(name, dt, id)
                read = read AndAlso p.AllowRead
                write = write AndAlso p.AllowWrite
                level = Math.Min(level, p.GroupLevel)
            Next
            Return New Secure.Interface.SecurityPolicy(name, read, write, level)
        End Function

        Private Shared Function Resolve(ByVal name As String, ByVal dt As DataTable, ByVal id As String) As Secure.Interface.SecurityPolicy
            Dim read As Boolean, write As Boolean, level As Integer
            If dt IsNot Nothing Then
                Dim applies As Func(Of String, Boolean) = Function(project As String) project = "" OrElse (id IsNot Nothing AndAlso id.Trim("'"c).StartsWith(project))
                Dim projects = dt.Rows.Cast(Of DataRow).Select(Function(r) If(IsDBNull(r("project")), "", CStr(r("project"))))
                Dim longest As Integer = projects.Where(applies).Select(Function(p) p.Length).DefaultIfEmpty(0).Max
                For Each r As DataRow In dt.Rows
                    Dim project As String = If(IsDBNull(r("project")), "", CStr(r("project")))
                    If Not applies(project) OrElse project.Length <> longest Then Continue For
                    read = read OrElse CBool(r("allow_read"))
                    write = write OrElse CBool(r("allow_write"))
                    level = Math.Max(level, CInt(r("group_level")))
                Next
            End If
            Return New Secure.Interface.SecurityPolicy(name, read, write, level)
        End Function
    End Class

End Namespace
