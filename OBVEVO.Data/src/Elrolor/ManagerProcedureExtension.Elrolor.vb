Imports GARTARO.NameDeclension.Core
Imports OBVEVO.Domain.Declension
Imports OBVEVO.Domain.ManagerProcedure

Namespace ManagerProcedure.Controllers

    ''' <summary>
    ''' The court acts of a procedure in the EFRSB texts: the act that began the procedure
    ''' (beginFoundation, begin_foundation_court) and the one that appointed the manager
    ''' (appointFoundation, appoint_foundation_court, assigned_manager_date).
    ''' </summary>
    Public NotInheritable Class ManagerProcedureExtension

        Private Sub New()
        End Sub

        ''' <summary>
        ''' "Решением Арбитражного суда …" for the act: its kind in the instrumental case and the
        ''' court in the genitive, the court that issued it (foundationCourt) when one is written,
        ''' else the procedure's court (courtName); with a capital first letter when asked
        ''' (the callers ask for it for the act that began the procedure).
        ''' </summary>
        Public Shared Function GetFoundationTextForEFRSB(ByVal act As DocumentOnInproductionProcedure, ByVal courtName As String,
                                                         ByVal foundationCourt As String, ByVal isFirstCharUpper As Boolean) As String
            Dim court As String = If(String.IsNullOrWhiteSpace(foundationCourt), courtName, foundationCourt).Trim()
            Dim text As String = DeclensionUtils.GetTextToPadezh(act.GetText(isFirstCharUpper), Padezh.Ablative)
            If act = DocumentOnInproductionProcedure.Aforemention Then Return text & " судебным актом"
            Return If(court = String.Empty, text, text & " " & DeclensionUtils.GetTextToPadezh(court, Padezh.Genitive))
        End Function

        ''' <summary>
        ''' Whether the manager was appointed by the act that began the procedure (no act of its
        ''' own is written, it is the "aforementioned" one, or it is of the same kind, court and date).
        ''' </summary>
        Public Shared Function IsAppointFondationMatchWithBeginFoundation(ByVal row As ManagerProcedureDS.ManagerProcedureRow) As Boolean
            If row.IsappointFoundationNull() OrElse row.appointFoundation = DocumentOnInproductionProcedure.Aforemention Then Return True
            If row.IsbeginFoundationNull() OrElse row.appointFoundation <> row.beginFoundation Then Return False
            Dim appointCourt As String = If(row.Isappoint_foundation_courtNull(), String.Empty, row.appoint_foundation_court.Trim())
            Dim beginCourt As String = If(row.Isbegin_foundation_courtNull(), String.Empty, row.begin_foundation_court.Trim())
            If Not String.Equals(appointCourt, beginCourt, StringComparison.OrdinalIgnoreCase) Then Return False
            Return row.Isassigned_manager_dateNull() OrElse row.Isprocedure_startNull() OrElse row.assigned_manager_date.Date = row.procedure_start.Date
        End Function

        Public Shared Function IsAppointFondationMatchWithBeginFoundation(ByVal row As ManagerProcedureDS.ManagerProcedureRow, ByVal procedureType As DBCommon.ManagerProcedureType) As Boolean
            Return IsAppointFondationMatchWithBeginFoundation(row)
        End Function

    End Class

End Namespace
