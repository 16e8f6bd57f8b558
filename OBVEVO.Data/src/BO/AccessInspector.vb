Imports GARTARO.Domain
Imports OBVEVO.Common

''' <summary>
''' The rights of the signed-in user on the data: whose rows they are (the author column) and
''' whether the budget of a procedure may be changed.
''' </summary>
Public NotInheritable Class AccessInspector

    ''' <summary>UserList.accesslevel of an administrator.</summary>
    Private Const AdminAccessLevel As Integer = 1

    Private Shared s_instance As AccessInspector
    Private ReadOnly _user As User

    Private Sub New(ByVal user As User)
        _user = user
    End Sub

    ''' <summary>The inspector of the user signed in (Initialise).</summary>
    Public Shared ReadOnly Property Instance As AccessInspector
        Get
            Return s_instance
        End Get
    End Property

    ''' <summary>Sets the user signed in.</summary>
    Public Shared Sub Initialise(ByVal user As User)
        s_instance = New AccessInspector(user)
    End Sub

    Public ReadOnly Property User_Id As Guid
        Get
            Return If(_user Is Nothing, Guid.Empty, _user.Id)
        End Get
    End Property

    ''' <summary>
    ''' True when the budget of the procedure may only be read: the procedure is closed, or, in
    ''' the enterprise edition, the user is no administrator and has no role in its working group.
    ''' </summary>
    Public Function ReadOnlyBudget(ByVal procedure As ManagerProcedureDS.ManagerProcedureRow) As Boolean
        If Not procedure.IsclosedNull() AndAlso procedure.closed Then Return True
        If Not Common.Common.g_IsEnterprise OrElse (_user IsNot Nothing AndAlso _user.AccessLevel = AdminAccessLevel) Then Return False
        Return Not BO.UserProcedureBO.CheckUserProcedure(User_Id, procedure.manproc_id)
    End Function

    ''' <summary>
    ''' Sets the author of a row (its author column) to the user: always when overwrite, else
    ''' only when the row has none. The user who saves the row is handed on by the callers; the
    ''' rows keep no editor.
    ''' </summary>
    Public Shared Sub SetRowAuthor(ByVal row As DataRow, ByVal author As User, ByVal overwrite As Boolean, ByVal editor As User)
        If row Is Nothing OrElse author Is Nothing OrElse Not row.Table.Columns.Contains("author") Then Return
        If overwrite OrElse row.IsNull("author") Then row("author") = author.Id
    End Sub

    ''' <summary>The author of a row; Guid.Empty when it has none.</summary>
    Public Shared Function GetRowAuthor(ByVal row As DataRow) As Guid
        If row Is Nothing OrElse Not row.Table.Columns.Contains("author") OrElse row.IsNull("author") Then Return Guid.Empty
        Return CType(row("author"), Guid)
    End Function

End Class
