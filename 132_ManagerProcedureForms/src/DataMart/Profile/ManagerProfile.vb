' Holds a manager's identifying details and data-mart access state as two nested property groups,
' each created empty along with the profile, with the access load date stored as preformatted
' text.
Imports OBVEVO.Domain.Address

Namespace DataMart.Profile
	Public Class ManagerProfile

		Public Property Details As New ManagerDetails
		Public Property DataMartSettings As New DataMartAccess

		Public Class ManagerDetails
			Public Property ShortName As String
			Public Property FullName As String
			Public Property INN As String
			Public Property OGRN As String
			Public Property MemberNo As String
			Public Property Address As AddressModel
		End Class

		Public Class DataMartAccess
			Public Property Email As String
			Public Property HasAccess As Boolean
			Public Property LoadDate As String

			''' <summary>
			''' A date becomes day.month.four-digit-year text with literal dots, and a missing date
			''' becomes an empty string, never Nothing.
			''' </summary>
			Public Sub SetLoadDate(dateTime As Date?)
				If (dateTime.HasValue) Then
					LoadDate = dateTime.Value.ToString("dd.MM.yyyy")
				Else
					LoadDate = String.Empty
				End If
			End Sub
		End Class
	End Class
End Namespace
