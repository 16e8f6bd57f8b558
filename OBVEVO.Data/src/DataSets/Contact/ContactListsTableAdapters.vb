' The TableAdapters of the lists beside the contacts: the debtor's workers (each a person
' contact), the objects under construction of a builder debtor, and the contact types.

Namespace WorkerDSTableAdapters

    ''' <summary>
    ''' Reads the debtor's workers with their names, address and sex from their person contact
    ''' (Worker.contact_id; the worker's own columns where it has none) and writes Worker rows.
    ''' </summary>
    Public Class WorkerTableAdapter
        Inherits TableAdapterBase

        Private Const SelectText As String =
            "SELECT W.worker_id, W.contact_id, W.deptor_id, W.position, W.date_notification, W.order_date, W.order_number, " &
            "W.is_member_assembly, W.fired, COALESCE(C.lastname, W.lastname) AS lastname, COALESCE(C.firstname, W.firstname) AS firstname, " &
            "COALESCE(C.middlename, W.middlename) AS middlename, COALESCE(C.post_index, W.post_index) AS post_index, " &
            "COALESCE(C.region1, W.region1) AS region1, COALESCE(C.city, W.city) AS city, COALESCE(C.a_address, W.a_address) AS a_address, " &
            "COALESCE(C.sex, W.sex) AS sex FROM Worker AS W LEFT JOIN Contact AS C ON C.contact_id = W.contact_id"

        Public Sub New()
            MyBase.New("Worker", SelectText, "worker_id")
        End Sub

        Friend Function FillBy(ByVal table As WorkerDS.WorkerDataTable, ByVal condition As String, ByVal ParamArray values As Object()) As Integer
            Return FillWhere(table, condition, values)
        End Function

    End Class

End Namespace

Namespace BuildingDSTableAdapters

    ''' <summary>Reads and writes the objects under construction of a builder debtor (Building rows).</summary>
    Public Class BuildingTableAdapter
        Inherits TableAdapterBase

        Public Sub New()
            MyBase.New("Building", "SELECT B.* FROM Building AS B", "building_id")
        End Sub

        Friend Function FillBy(ByVal table As BuildingDS.BuildingDataTable, ByVal condition As String, ByVal ParamArray values As Object()) As Integer
            Return FillWhere(table, condition, values)
        End Function

    End Class

End Namespace

Namespace ContactTypeDSTableAdapters

    ''' <summary>Reads the contact types (ContactType rows).</summary>
    Public Class ContactTypeTableAdapter
        Inherits TableAdapterBase

        Public Sub New()
            MyBase.New("ContactType", "SELECT CT.* FROM ContactType AS CT", "type_id")
        End Sub

        Friend Function FillBy(ByVal table As ContactTypeDS.ContactTypeDataTable, ByVal condition As String, ByVal ParamArray values As Object()) As Integer
            Return FillWhere(table, condition, values)
        End Function

    End Class

End Namespace
