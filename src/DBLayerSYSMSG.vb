Imports System.Data.Common
Imports ISH.XMLStructure

''' <summary>
''' Reads and writes the system messages in T_FM_SYSMSG. USERS, GROUPS and DOXGROUPS hold the
''' ids of the recipients, comma-separated; STATE 10 is a normal message, 20 a deleted one.
''' </summary>
Public Class DBLayerSYSMSG

    ''' <summary>
    ''' The active messages (STATE 10, START_DATE not after now) addressed to the user directly,
    ''' through one of his groups or through one of his DOX groups, newest first.
    ''' </summary>
    Public Shared Function SelectUserSysMsg(ByVal ds As ISHDataSource, ByVal userId As Integer) As DataTable
        Return SelectSysMsg(ds, userId, True)
    End Function

    ''' <summary>
    ''' The active messages addressed to the user directly or through one of his groups; DOX
    ''' groups are not taken into account.
    ''' </summary>
    Public Shared Function SelectUserSysMsgFromISH(ByVal ds As ISHDataSource, ByVal userId As Integer) As DataTable
        Return SelectSysMsg(ds, userId, False)
    End Function

    Private Shared Function SelectSysMsg(ByVal ds As ISHDataSource, ByVal userId As Integer, ByVal withDoxGroups As Boolean) As DataTable
        Dim strselect As String
        strselect = "select m.*,user_c.name as FromUserName from t_fm_sysmsg as m" & vbCrLf
        strselect &= "left join ixuser as user_c on m.from_user=user_c.id" & vbCrLf
        strselect &= "where m.state=@state and m.start_date<=getdate()" & vbCrLf
        ' The id lists are enclosed in commas, so ",1," finds the id 1 but not 11.
        strselect &= "and (',' + m.users + ',' like '%,' + @useridtxt + ',%'" & vbCrLf
        strselect &= "or exists (select 1 from ixusergroup as ug where ug.user_id=@userid and ',' + m.groups + ',' like '%,' + convert(nvarchar(20), ug.group_id) + ',%')" & vbCrLf
        If withDoxGroups Then
            strselect &= "or exists (select 1 from torterio_dox.groupusers as dg where dg.user_id=@userid and ',' + m.doxgroups + ',' like '%,' + convert(nvarchar(20), dg.group_id) + ',%')" & vbCrLf
        End If
        strselect &= ")" & vbCrLf
        strselect &= "order by m.start_date desc" & vbCrLf

        Dim pars(2) As DbParameter
        pars(0) = ds.GetNewParameter("@state", CInt(FSysMsgList.MsgState.Normal))
        pars(1) = ds.GetNewParameter("@userid", userId)
        pars(2) = ds.GetNewParameter("@useridtxt", userId.ToString)
        Return ds.RunQuery(strselect, pars)
    End Function

    ''' <summary>
    ''' Writes a message row: an Added row is inserted, a Modified row updated by its ID.
    ''' Rows in any other state are left alone.
    ''' </summary>
    Public Shared Sub InsertUpdateSysMsg(ByVal ds As ISHDataSource, ByVal row As DataRow)
        Dim strSQL As String
        Select Case row.RowState
            Case DataRowState.Added
                strSQL = "insert into t_fm_sysmsg (subject,msg,category,from_user,start_date,state,users,groups,doxgroups,cruid,crdat,chuid,chdat)" & vbCrLf
                strSQL &= "values (@subject,@msg,@category,@from_user,@start_date,@state,@users,@groups,@doxgroups,@cruid,@crdat,@chuid,@chdat)"
            Case DataRowState.Modified
                strSQL = "update t_fm_sysmsg set subject=@subject,msg=@msg,category=@category,from_user=@from_user,start_date=@start_date,state=@state," & vbCrLf
                strSQL &= "users=@users,groups=@groups,doxgroups=@doxgroups,cruid=@cruid,crdat=@crdat,chuid=@chuid,chdat=@chdat" & vbCrLf
                strSQL &= "where id=@id"
            Case Else
                Exit Sub
        End Select

        Dim pars As New List(Of DbParameter)
        For Each col As String In {"SUBJECT", "MSG", "CATEGORY", "FROM_USER", "START_DATE", "STATE", "USERS", "GROUPS", "DOXGROUPS", "CRUID", "CRDAT", "CHUID", "CHDAT"}
            pars.Add(ds.GetNewParameter("@" & col.ToLower, row(col)))
        Next
        If row.RowState = DataRowState.Modified Then
            pars.Add(ds.GetNewParameter("@id", row("ID")))
        End If
        ds.ExcecuteNonQuery(strSQL, pars.ToArray)
    End Sub
End Class
