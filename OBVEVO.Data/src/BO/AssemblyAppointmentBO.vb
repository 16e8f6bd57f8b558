Imports GARTARO.Domain

Namespace BO

    ''' <summary>The tasks of the planning calendar for the procedures' meetings (type Assembly, ref_id the meeting).</summary>
    Public NotInheritable Class AssemblyAppointmentBO

        Private Sub New()
        End Sub

        Private Shared Function Title(ByVal meeting As AssemblyDS.AssemblyRow) As String
            Select Case CType(If(meeting.IstypeNull(), 0, meeting.type), AssemblyType)
                Case AssemblyType.Committee : Return "Заседание комитета кредиторов"
                Case AssemblyType.Workers : Return "Собрание работников должника"
                Case AssemblyType.Builders : Return "Собрание участников строительства"
                Case Else : Return "Собрание кредиторов"
            End Select
        End Function

        ''' <summary>Makes the task of a meeting on its date, by and for a user.</summary>
        Public Shared Sub CreateAppointmentForAssembly(ByVal meeting As AssemblyDS.AssemblyRow, ByVal user As User)
            If meeting.Isassembly_dateNull() OrElse meeting.Ismanproc_idNull() Then Return
            Dim procedure As ManagerProcedureDS.ManagerProcedureRow = ManagerProcedureBO.GetByManProcId(meeting.manproc_id).ManagerProcedure.FirstOrDefault()
            If procedure Is Nothing Then Return
            AppointmentBO.CreateAppointment(AppointmentBO.ActionTask(procedure, meeting.assembly_id, Title(meeting), If(meeting.IsnameNull(), "", meeting.name), "",
                                                                     AppointmentType.Assembly, 0, meeting.assembly_date, user))
        End Sub

        Public Shared Sub CreateAppointmentForAssembly(ByVal assemblyId As Guid, ByVal user As User)
            Dim meeting As AssemblyDS.AssemblyRow = AssemblyBO.GetByID(assemblyId).Assembly.FirstOrDefault()
            If meeting IsNot Nothing Then CreateAppointmentForAssembly(meeting, user)
        End Sub

        ''' <summary>The tasks of a meeting follow its date and its being held.</summary>
        Public Shared Sub UpdateAppoinmentsByAssembly(ByVal meeting As AssemblyDS.AssemblyRow)
            If meeting.Ismanproc_idNull() Then Return
            Dim tasks As List(Of Appointment) = AppointmentBO.DSToList(AppointmentBO.GetAppoinmentsByManProcID(meeting.manproc_id)).Where(Function(a) a.RefID = meeting.assembly_id).ToList()
            For Each task As Appointment In tasks
                If Not meeting.Isassembly_dateNull() Then
                    task.AppointmentDate = meeting.assembly_date
                    task.AppointmentEndDate = meeting.assembly_date.AddHours(1)
                End If
                task.Done = Not meeting.IsdoneNull() AndAlso meeting.done
                task.UpdatedDate = Date.Now
                AppointmentBO.UpdateAppointment(task)
            Next
        End Sub

    End Class

End Namespace
