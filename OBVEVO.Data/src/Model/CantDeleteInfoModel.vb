Namespace Model

    ''' <summary>
    ''' Where a contact is still in use, as the report of a refused deletion lists it: per kind of
    ''' use the debtors (with their procedures) it is used for.
    ''' </summary>
    Public Class CantDeleteInfoModel

        Public Sub New(ByVal contactName As String)
            Me.ContactName = contactName
        End Sub

        Public Property ContactName As String
        Public ReadOnly Property ProcedureLinks As New List(Of String)
        Public ReadOnly Property CreditorRegistry As New List(Of String)
        Public ReadOnly Property CurrentClaim As New List(Of String)
        Public ReadOnly Property LivingQuarters As New List(Of String)
        Public ReadOnly Property Debitors As New List(Of String)
        Public ReadOnly Property Declarants As New List(Of String)
        Public ReadOnly Property Newspapers As New List(Of String)
        Public ReadOnly Property Workers As New List(Of String)
        Public ReadOnly Property ControlPersons As New List(Of String)
        Public ReadOnly Property DeptorAccount As New List(Of String)
        Public ReadOnly Property Ifns As New List(Of String)
        Public ReadOnly Property LawCourts As New List(Of String)
        Public ReadOnly Property Mails As New List(Of String)
        Public ReadOnly Property RegistryOwners As New List(Of String)
        Public ReadOnly Property RosReestr As New List(Of String)

        ''' <summary>True when any use is listed.</summary>
        Public ReadOnly Property HasUsages As Boolean
            Get
                Return {ProcedureLinks, CreditorRegistry, CurrentClaim, LivingQuarters, Debitors, Declarants, Newspapers, Workers, ControlPersons,
                        DeptorAccount, Ifns, LawCourts, Mails, RegistryOwners, RosReestr}.Any(Function(list) list.Count > 0)
            End Get
        End Property

    End Class

End Namespace
