Imports GARTARO.NameDeclension.Core
Imports GARTARO.NameDeclension.Data
Imports OBVEVO.Domain.Declension

Namespace BO

    ''' <summary>
    ''' The debtor's name in the six cases: the declension stored for it (NameDeclension row of its
    ''' declension_id), else a citizen's name declined by the rules, else an organization's name
    ''' declined as a text (in Lastname).
    ''' </summary>
    Public NotInheritable Class DebtorDeclension

        Private Sub New()
        End Sub

        Public Shared Function GetNameDeclension(ByVal row As DeptorDS.DeptorRow, Optional ByVal transaction As IDbTransaction = Nothing,
                                                 Optional ByVal connection As IDbConnection = Nothing) As DeclensionFIOInfo
            If Not row.Isdeclension_idNull() Then
                Dim stored As DeclensionFIOInfo = NameDeclensions.Stored(row.declension_id, transaction, connection)
                If stored IsNot Nothing Then Return stored
            End If
            If DeptorBO.IsPhysical(row) Then
                Return DeclinerFactory.CreateForPerson().GetDeclensionByName(Text(row, "last_name"), Text(row, "first_name"), Text(row, "middle_name"),
                                                                             Not row.IssexNull() AndAlso Not row.sex)
            End If
            Return NameDeclensions.OfText(Text(row, "name"))
        End Function

        ''' <summary>The debtor's whole name in each case.</summary>
        Public Shared Function GetFullNameDeclension(ByVal row As DeptorDS.DeptorRow) As Declension(Of String)
            Return NameDeclensions.FullNames(GetNameDeclension(row))
        End Function

        Private Shared Function Text(ByVal row As DataRow, ByVal column As String) As String
            Return If(row.IsNull(column), String.Empty, row(column).ToString().Trim())
        End Function

    End Class

    ''' <summary>The manager's name in the six cases: the stored declension, else the name declined by the rules.</summary>
    Public NotInheritable Class ManagerDeclension

        Private Sub New()
        End Sub

        Public Shared Function GetNameDeclension(ByVal row As ManagerDS.ManagerRow, Optional ByVal connection As IDbConnection = Nothing) As DeclensionFIOInfo
            If Not row.Isdeclension_idNull() Then
                Dim stored As DeclensionFIOInfo = NameDeclensions.Stored(row.declension_id, Nothing, connection)
                If stored IsNot Nothing Then Return stored
            End If
            Return DeclinerFactory.CreateForPerson().GetDeclensionByName(If(row.IslastnameNull(), String.Empty, row.lastname),
                                                                         If(row.IsfirstnameNull(), String.Empty, row.firstname),
                                                                         If(row.IsmiddlenameNull(), String.Empty, row.middlename),
                                                                         Not row.IssexNull() AndAlso Not row.sex)
        End Function

    End Class

    Friend Module NameDeclensions

        ''' <summary>The declension stored under the id, or Nothing.</summary>
        Friend Function Stored(ByVal declensionId As Guid, ByVal transaction As IDbTransaction, ByVal connection As IDbConnection) As DeclensionFIOInfo
            If declensionId = Guid.Empty Then Return Nothing
            Dim conn As IDbConnection = If(connection, If(transaction IsNot Nothing, transaction.Connection, DB.g_Connection))
            If conn Is Nothing Then Return Nothing
            Return DeclensionDAOFactory.CreateForPerson(conn).GetById(declensionId, transaction)
        End Function

        ''' <summary>A text (an organization's name) declined, each case in Lastname.</summary>
        Friend Function OfText(ByVal text As String) As DeclensionFIOInfo
            Dim cases As Declension(Of String) = DeclensionUtils.GetTextToDeclension(text)
            Dim result As New DeclensionFIOInfo()
            result.Nominative.Lastname = If(cases.Nominative, text)
            result.Genitive.Lastname = If(cases.Genitive, text)
            result.Dative.Lastname = If(cases.Dative, text)
            result.Accusative.Lastname = If(cases.Accusative, text)
            result.Ablative.Lastname = If(cases.Ablative, text)
            result.Prepositional.Lastname = If(cases.Prepositional, text)
            Return result
        End Function

        Friend Function FullNames(ByVal info As DeclensionFIOInfo) As Declension(Of String)
            Return New Declension(Of String)() With {
                .Nominative = DeclensionUtils.GetFullName(info.Nominative), .Genitive = DeclensionUtils.GetFullName(info.Genitive),
                .Dative = DeclensionUtils.GetFullName(info.Dative), .Accusative = DeclensionUtils.GetFullName(info.Accusative),
                .Ablative = DeclensionUtils.GetFullName(info.Ablative), .Prepositional = DeclensionUtils.GetFullName(info.Prepositional)}
        End Function

    End Module

End Namespace
