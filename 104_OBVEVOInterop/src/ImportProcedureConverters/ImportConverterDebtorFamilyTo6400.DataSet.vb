Imports Newtonsoft.Json
Imports GARTARO.Debtor.Main.DebtorFamily.DataSets
Imports OBVEVO.Domain.DebtorFamily

Namespace OBVEVO.Interop.ImportProcedureConverters
    Partial Public Class ImportConverterDebtorFamilyTo6400

        ''' <summary>
        ''' Adds a DebtorFamily row per family member, with the column values the debtor's family is
        ''' stored with (GARTARO.Debtor.Main DebtorFamilyDAO): a spouse keeps no living-wage type and no
        ''' age notification.
        ''' </summary>
        Private Shared Sub FillDebtorFamilyDataSet(ds As DebtorFamilyDS, members As IEnumerable(Of DebtorFamilyModel))
            For Each item In members
                Dim spouse As Boolean = item.Relationship = RelationshipType.Spouse
                Dim passport = If(item.Passport, New Global.OBVEVO.Domain.PassportDocument.PassportInfo())
                Dim row = ds.DebtorFamily.NewDebtorFamilyRow()
                row("id") = item.Id
                row("debtor_id") = item.DebtorId
                row("contact_id") = DbValue(item.ContactId)
                row("lastname") = DbValue(item.Lastname)
                row("firstname") = DbValue(item.Firstname)
                row("middlename") = DbValue(item.Middlename)
                row("sex") = item.Sex
                row("inn") = DbValue(item.INN)
                row("snils") = DbValue(item.SNILS)
                row("post_index") = DbValue(item.PostIndex)
                row("region") = DbValue(item.Region)
                row("region_id") = DbValue(item.RegionId)
                row("city") = DbValue(item.City)
                row("a_address") = DbValue(item.AAddress)
                row("birth_date") = DbValue(passport.BirthDate)
                row("birth_place") = DbValue(passport.BirthPlace)
                row("passport_serial") = DbValue(passport.Serial)
                row("passport_number") = DbValue(passport.Number)
                row("passport_given_by") = DbValue(passport.GivenBy)
                row("passport_given_code") = DbValue(passport.GivenCode)
                row("passport_given_date") = DbValue(passport.GivenDate)
                row("certificates_json") = DbValue(Global.GARTARO.Debtor.Main.DebtorFamily.Data.DebtorFamilyDAO.SerializeCertificates(item.Certificates))
                row("marriage_contracts_json") = DbValue(If(item.MarriageContracts Is Nothing, Nothing, JsonConvert.SerializeObject(item.MarriageContracts)))
                row("previous_data_json") = DbValue(If(item.PreviousData Is Nothing, Nothing, JsonConvert.SerializeObject(item.PreviousData)))
                row("relationship") = CShort(item.Relationship)
                row("is_dependent") = item.IsDependent
                row("is_heir") = item.IsHeir
                row("living_wage_type") = If(spouse, DBNull.Value, CObj(CShort(item.LivingWageType)))
                row("no_pay_reason") = DbValue(item.NoPayReason)
                row("reach_age_notify") = If(spouse, DBNull.Value, CObj(CShort(item.ReachAgeNotify)))
                Dim foundation = item.RequestFoundation?.FoundationType
                row("request_foundation_type") = If(foundation.HasValue, CObj(CShort(foundation.Value)), DBNull.Value)
                row("request_foundation_date") = DbValue(item.RequestFoundation?.FoundationDate)
                ds.DebtorFamily.AddDebtorFamilyRow(row)
            Next
        End Sub

        Private Shared Function DbValue(value As Object) As Object
            Return If(value, DBNull.Value)
        End Function

    End Class
End Namespace
