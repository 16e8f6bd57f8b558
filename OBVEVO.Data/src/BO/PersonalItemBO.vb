Imports OBVEVO.Data.PersonalItemDSTableAdapters

Namespace BO

    ''' <summary>The items of a citizen's property kept as JSON (PersonalItem).</summary>
    Public NotInheritable Class PersonalItemBO

        Private Sub New()
        End Sub

        ''' <summary>A new item row of the data set (not yet added) of a procedure, with a new id.</summary>
        Public Shared Function NewPersonalItemRow(ByVal ds As PersonalItemDS, ByVal manProcId As Guid) As PersonalItemDS.PersonalItemRow
            Dim row As PersonalItemDS.PersonalItemRow = ds.PersonalItem.NewPersonalItemRow()
            row.item_id = Guid.NewGuid()
            row.manproc_id = manProcId
            Return row
        End Function

        Public Shared Function GetById(ByVal itemId As Guid) As PersonalItemDS
            Dim result As New PersonalItemDS()
            Call New PersonalItemTableAdapter().FillById(result.PersonalItem, itemId)
            Return result
        End Function

        Public Shared Function GetByManProcId(ByVal manProcId As Guid) As PersonalItemDS
            Dim result As New PersonalItemDS()
            Call New PersonalItemTableAdapter().FillByManProcId(result.PersonalItem, manProcId)
            Return result
        End Function

        Public Shared Function Create(ByVal ds As PersonalItemDS) As Guid
            Return SaveNew(New PersonalItemTableAdapter(), ds.PersonalItem, "item_id")
        End Function

        Public Shared Sub Update(ByVal ds As PersonalItemDS)
            Call New PersonalItemTableAdapter().Update(ds.PersonalItem)
        End Sub

        Public Shared Sub Delete(ByVal itemId As Guid)
            Call New PersonalItemTableAdapter().DeleteById(itemId)
        End Sub

    End Class

End Namespace
