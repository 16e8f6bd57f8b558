' Holds state shared across a report generation pass: a parameter cache, id lists and three row
' counters. Reinit clears only arCIds, arDIds, arUSIds, arAIIds and arAIds and sets the counters
' to -1, leaving the other lists, paramCache and mailOutList untouched.
Imports OBVEVO.Data
Imports OBVEVO.Domain
Imports OBVEVO.Domain.CreditorMeetings.Document

Public Class GenerationContext
	Public paramCache As New InternalDS
	Public arCIds As New ArrayList
	Public arDIds As New ArrayList

	Public arAIds As New ArrayList
    Public arWIds As New List(Of Guid)()
	Public arIGIds As New List(Of Guid)()

	Public creditorRowNumber As Integer
	Public deptorRowNumber As Integer

	Public arUSIds As New ArrayList
	Public arAIIds As New ArrayList
	Public uchsobrRowNumber As Integer
	Public arClericalWork As New List(Of Guid)()
	Public arCCIds As New List(Of PrintMemberInfo)
	Public mailOutList As IList
    
	Public Sub Reinit()
		arCIds.Clear()
		arDIds.Clear()
		arUSIds.Clear()
		arAIIds.Clear()
		If Not arAIds Is Nothing Then
			arAIds.Clear()
		End If
		creditorRowNumber = -1
		deptorRowNumber = -1
		uchsobrRowNumber = -1
	End Sub
End Class
