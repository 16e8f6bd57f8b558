' Finds an existing contact row that matches an imported contact, and builds a lookup of
' commitment rows by normalized name. FindMatchingContact narrows the table to rows of the same
' contact type, then applies one of two matching rules, and the first matching row in table order
' wins. BuildCommitmentIndex keys rows by trimmed, lower-cased name, so lookups ignore case and
' surrounding spaces.
Imports OBVEVO.Data
Imports OBVEVO.Data.ContactDS
Imports System.Data
Imports System.Collections.Generic
Imports System.Linq

Namespace App.CreditorImport
Public Module ContactFinder
#Region "public extensions"
    Public Function FindMatchingContact(ByVal table As ContactDS.ContactDataTable, ByVal findContact As ContactDS.ContactRow) As ContactDS.ContactRow
        Dim result As ContactDS.ContactRow = Nothing
        ' Candidates are limited to the same type_id and copied into an array once, so the
        ' FirstOrDefault calls below scan a fixed snapshot.
        Dim candidates As IEnumerable(Of ContactDS.ContactRow) = table.Where(Function(row As ContactDS.ContactRow)
                                                                                 Return row.type_id = findContact.type_id
                                                                             End Function).ToArray

        If findContact.type_id = DBCommon.GetGuid(DBCommon.ContactType.Bank) Then
            ' A bank whose main_bank_id is set, non-empty and not its own id matches only by id,
            ' or by equal inn together with equal firstname, so a shared inn alone is not enough.
            If Not findContact.Ismain_bank_idNull AndAlso findContact.main_bank_id <> Guid.Empty AndAlso findContact.main_bank_id <> findContact.contact_id Then
                result = candidates.FirstOrDefault(Function(row As ContactDS.ContactRow)
                                                       Return row.contact_id = findContact.contact_id OrElse (Not row.IsinnNull AndAlso Not findContact.IsinnNull AndAlso row.inn = findContact.inn AndAlso Not row.IsfirstnameNull AndAlso Not findContact.IsfirstnameNull AndAlso row.firstname = findContact.firstname)
                                                   End Function)
            Else
                result = candidates.FirstOrDefault(Function(row As ContactDS.ContactRow)
                                                       ' Any one test matches here: same id, same full name
                                                       ' where the candidate has neither inn nor ogrn, same
                                                       ' inn, or same ogrn. For example, a candidate with
                                                       ' the same name but a different inn can still match
                                                       ' through its ogrn.
                                                       Return row.contact_id = findContact.contact_id OrElse (row.ContactFullName = findContact.ContactFullName AndAlso row.IsinnNull AndAlso row.IsogrnNull) OrElse (Not row.IsinnNull AndAlso Not findContact.IsinnNull AndAlso row.inn = findContact.inn) OrElse (Not row.IsogrnNull AndAlso Not findContact.IsogrnNull AndAlso row.ogrn = findContact.ogrn)
                                                   End Function)
            End If
        Else
            result = candidates.FirstOrDefault(Function(row As ContactDS.ContactRow)
                                                   Return row.contact_id = findContact.contact_id OrElse (row.ContactFullName = findContact.ContactFullName AndAlso row.IsinnNull AndAlso row.IsogrnNull) OrElse (Not row.IsinnNull AndAlso Not findContact.IsinnNull AndAlso row.inn = findContact.inn) OrElse (Not row.IsogrnNull AndAlso Not findContact.IsogrnNull AndAlso row.ogrn = findContact.ogrn)
                                               End Function)
        End If

        Return result
    End Function

    Public Function BuildCommitmentIndex(ByVal table As CommitmentDS.CommitmentDataTable) As Dictionary(Of String, CommitmentDS.CommitmentRow)
        Dim dictionary As New Dictionary(Of String, CommitmentDS.CommitmentRow)
        Dim row As CommitmentDS.CommitmentRow
        For Each row In table
            ' " Rent" and "RENT" both become "rent"; the first row with that key is kept and later
            ' duplicates are skipped instead of throwing.
            Dim key As String = row.commitment_name.Trim.ToLower
            If Not dictionary.ContainsKey(key) Then
                dictionary.Add(key.ToLower, row)
            End If
        Next

        Return dictionary
    End Function

#End Region
End Module
End Namespace
