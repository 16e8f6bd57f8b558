' Builds and opens report documents for one manager procedure, optionally registering each one as
' an outgoing mail record. CreateDocumentGenerator reads the procedure row and picks a document id
' and a recurrence id from the procedure type. It returns a generator whose parameters are already
' prepared. GenerateAndOpenDocument then edits the "reportdate", "mail_out" and "manager_sign"
' parameters, generates the file, links any mail record to it and opens it. The procedure id, user
' id and owner form given to the constructor are shared by every call.
Imports OBVEVO.Common
Imports OBVEVO.Data

Namespace ManagerProcedureForms
  Public Class ProcedureDocumentCoordinator

    ''' <summary>
    ''' Key of the procedure whose row, appeals and mail numbering every method works on.
    ''' </summary>
    Private ReadOnly mManagerProcedureId As Guid

    Private ReadOnly mUserId As Guid

    Private ReadOnly mOwnerForm As System.Windows.Forms.Form

    ''' <summary>
    ''' Each procedure type uses one document id from the fields here and one recurrence id from the
    ''' fields below; both are passed to DocumentGenerator.
    ''' </summary>
    Private ReadOnly _ManagerReportDocumentId As Guid = New Guid("{000001BC-0000-0000-0000-000000000000}")

    Private ReadOnly _ObservationReportDocumentId As Guid = New Guid("{000000BA-0000-0000-0000-000000000000}")

    Private ReadOnly _PropertyRealizationReportDocumentId As Guid = New Guid("{000000BA-0000-0000-0000-000000000000}")

    Private ReadOnly _ProcedureDisciplineReportDocumentId As Guid = New Guid("{000000DD-0000-0000-0000-000000000000}")

    Private ReadOnly _ManagerReportRecurrenceID As Guid = New Guid("{00000495-0000-0000-0000-000000000000}")

    Private ReadOnly _ObservationReportRecurrenceID As Guid = New Guid("{00000466-0000-0000-0000-000000000000}")

    Private ReadOnly _PropertyRealizationReportRecurrenceID As Guid = New Guid("{00000535-0000-0000-0000-000000000000}")

    Private ReadOnly _ProcedureDisciplineReportRecurrenceID As Guid = New Guid("{000004C8-0000-0000-0000-000000000000}")

    ''' <summary>
    ''' True only when the workspace's current manager row exists and its signature image is not
    ''' null; it is computed once in the constructor and never refreshed.
    ''' </summary>
    Public ReadOnly HasManagerSignature As Boolean

#Region "Constructors"

    Public Sub New(ByVal mpGuid As Guid, ByVal userId As Guid, ByVal ownerForm As System.Windows.Forms.Form)
      mManagerProcedureId = mpGuid
      mUserId = userId
      mOwnerForm = ownerForm

      ' The lookup uses WorkspaceState.CurrentManagerId, not the manager stored on
      ' mManagerProcedureId.
      Dim Managers_BO As ManagerDS.ManagerRow = BO.ManagerBO.GetById(WorkspaceState.CurrentManagerId).Manager.FirstOrDefault()
      HasManagerSignature = (Not Managers_BO Is Nothing) AndAlso (Not Managers_BO.Issign_imageNull)

    End Sub
#End Region

    ''' <summary>
    ''' Compares calendar days only: with onDate at 14:00 on some day, an appeal dated that same day
    ''' gives False and one dated the next day gives True. It returns on the first such appeal, and
    ''' empty or unparseable dates are skipped.
    ''' </summary>
    Public Function HasAppealAfter(onDate As Date) As Boolean

      Dim Appeals_ManProcRows = Newtonsoft.Json.JsonConvert.DeserializeObject(Of List(Of OBVEVO.Domain.Procedures.AppealItem))(OBVEVO.Data.BO.ManagerProcedureBO.GetAppealsJsonByManprocId(mManagerProcedureId))

      For Each _Appeals_ManProc In Appeals_ManProcRows
        Dim _Date As DateTime
        ' TryParse uses the current culture, so date strings in another format are skipped rather
        ' than failing.
        If Not String.IsNullOrEmpty(_Appeals_ManProc.ДатаРассмотрения) AndAlso DateTime.TryParse(_Appeals_ManProc.ДатаРассмотрения, _Date) Then
          If _Date.Date > onDate.Date Then Return True
        End If
      Next

      Return False
    End Function

    ''' <summary>
    ''' Only the first procedure row is used; when there is none, an ApplicationException is thrown
    ''' instead of returning Nothing.
    ''' </summary>
    Public Function CreateDocumentGenerator(onDate As Date) As OBVEVO.Reports.DocumentGenerator
      ' Получаем идетификатор процедуры банкротства
      Dim _ManagerProcedureDS As ManagerProcedureDS = BO.ManagerProcedureBO.GetByManProcId(mManagerProcedureId)

      Dim _DeptorID As Guid = Guid.Empty
      Dim _ProcedureID As Guid = Guid.Empty
      Dim _ManagerID As Guid = Guid.Empty
      Dim _ReportID As Guid = Guid.Empty
      ' A procedure type matching none of the branches leaves both ids as Guid.Empty, and they are
      ' passed to the generator unchanged.
      Dim _DocumentID As Guid = Guid.Empty

      If _ManagerProcedureDS.ManagerProcedure.Count > 0 Then

        With _ManagerProcedureDS.ManagerProcedure(0)
          _DeptorID = .deptor_id
          _ProcedureID = .procedure_id
          _ManagerID = .manager_id

          If DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew) = _ProcedureID Or
            DBCommon.GetGuid(DBCommon.ManagerProcedureType.AbsentDebtorNew) = _ProcedureID Then
            _ReportID = _ManagerReportRecurrenceID
            _DocumentID = _ManagerReportDocumentId
          ElseIf DBCommon.GetGuid(DBCommon.ManagerProcedureType.ObservationNew) = _ProcedureID Then
            _ReportID = _ObservationReportRecurrenceID
            _DocumentID = _ObservationReportDocumentId
          ElseIf DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization) = _ProcedureID Then
            _ReportID = _PropertyRealizationReportRecurrenceID
            _DocumentID = _PropertyRealizationReportDocumentId
          ElseIf DBCommon.GetGuid(DBCommon.ManagerProcedureType.ExternalManagementNew) = _ProcedureID Then
            _ReportID = _ProcedureDisciplineReportRecurrenceID
            _DocumentID = _ProcedureDisciplineReportDocumentId
          End If

          ' DocumentOnDate is set in the initializer, so it is already in place when
          ' PrepareParameters runs.
          Dim Generator = New OBVEVO.Reports.DocumentGenerator(_DocumentID, mManagerProcedureId, _ManagerID, _ProcedureID, _DeptorID, _ReportID, mUserId, False, False) With {.DocumentOnDate = onDate}

          ' Fills generator.Params, which GenerateAndOpenDocument searches by dataname.
          Generator.PrepareParameters(_DocumentID)

          Return Generator

        End With

      Else
        Throw New ApplicationException("Процедура банкротства с заданным идентификатором не найдена")
      End If

    End Function


    ''' <summary>
    ''' Expects a generator with prepared Params, as returned by CreateDocumentGenerator. Parameters
    ''' are edited before GenerateDocument so that the generated file contains the edits.
    ''' </summary>
    Public Sub GenerateAndOpenDocument(ByVal generator As OBVEVO.Reports.DocumentGenerator, ByVal renameOnGenerating As Boolean, loggedInMailOut As Boolean, ByVal continueExecution As Boolean)
      Dim _mailOutInfo As KeyValuePair(Of Guid, String) = Nothing

#Region "Установка даты отчёта"
      Dim _ReportDate = CType(generator.Params, InternalDS.PropsDataTable).FirstOrDefault(Function(row) row.dataname = "reportdate")
      ' Without a "reportdate" parameter or a DocumentOnDate, the prepared value stays as it is.
      If Not _ReportDate Is Nothing Then
        If generator.DocumentOnDate.HasValue Then
          _ReportDate.value = Util.GetDate(generator.DocumentOnDate.Value, Util.DateFormat.Long)
        End If
      End If
#End Region

#Region "Реестр исходящей корреспонденции"
      ' The mail record gets today's date as its send date even when DocumentOnDate differs. Its
      ' number, or the underscore placeholder, is written into "mail_out" so that it prints in the
      ' document.
      If loggedInMailOut Then
        Dim documentText As String = GetDocumentText(generator)
        GetReportDate(generator)
        _mailOutInfo = CreateMailOut(Guid.Empty, documentText, Date.Now.Date, generator.DocumentID)
        Dim _MailOut = CType(generator.Params, InternalDS.PropsDataTable).FirstOrDefault(Function(row) row.dataname = "mail_out")
        If Not _MailOut Is Nothing Then
          _MailOut.value = _mailOutInfo.Value
        End If
      End If
#End Region

#Region "Обнуляем подпись"
      ' When continueExecution is False, "manager_sign" is blanked so that the document is
      ' produced without the signature.
      If Not continueExecution Then
        Dim _ManagerSign = CType(generator.Params, InternalDS.PropsDataTable).FirstOrDefault(Function(row) row.dataname = "manager_sign")
        If Not _ManagerSign Is Nothing Then
          _ManagerSign.value = String.Empty
        End If
      End If
#End Region

      Dim _DocumetDS As DocumentDS
      Dim _DocumentName As String

      _DocumetDS = BO.DocumentBO.GetById(generator.DocumentID)

      If _DocumetDS.Document.Count > 0 Then

        Dim _DocunentRow As DocumentDS.DocumentRow = _DocumetDS.Document(0)

        Dim DocumentDate As Date = If(generator.DocumentOnDate.HasValue, generator.DocumentOnDate.Value.Date, Date.Now.Date)

        _DocumentName = String.Format("{0} от {1}", _DocunentRow.name, DocumentDate.ToShortDateString())

        _DocumentName = Util.NormalizeFileName(_DocumentName)

      Else
        ' With no document row, an empty name is passed and GenerateDocument receives no explicit
        ' name.
        _DocumentName = String.Empty
      End If

      Dim docId As Guid = OBVEVO.Reports.BO.GenerationBO.GenerateDocument(generator.ActionID, generator.DocumentID, generator, Date.Now, generator.Params, renameOnGenerating, mUserId, String.Empty, Launcher.Host.IsTrial, _DocumentName).Value

      ' A link is made only if both the document and the kept mail record exist; a cancelled
      ' properties dialog leaves the key as Guid.Empty, so nothing is linked.
      If loggedInMailOut AndAlso docId <> Guid.Empty AndAlso _mailOutInfo.Key <> Guid.Empty Then
        UpdateMailOutOriginalDocument(_mailOutInfo.Key, docId)
      End If

      If docId <> Guid.Empty Then
        OBVEVO.Reports.BO.GenerationBO.OpenDocument(docId, Launcher.Host.IsTrial, False, False, "", mUserId)
      End If
    End Sub

    Private Function GetDocumentText(ByVal generator As OBVEVO.Reports.DocumentGenerator) As String
      Return BO.DocumentBO.GetNameById(generator.DocumentID) & String.Format(" от {0}", GetReportDate(generator).ToString("dd.MM.yyyy"))
    End Function

    ''' <summary>
    ''' Falls back to BaseGenerator.TimeProvider.Now, including the time of day, when no
    ''' DocumentOnDate is set.
    ''' </summary>
    Private Function GetReportDate(ByVal generator As OBVEVO.Reports.DocumentGenerator) As Date
      If generator.DocumentOnDate.HasValue Then
        Return generator.DocumentOnDate.Value
      Else
        Return OBVEVO.Reports.BaseGenerator.TimeProvider.Now
      End If
    End Function

    ''' <summary>
    ''' Points an existing mail record at the generated document; an unknown mailId does nothing.
    ''' </summary>
    Private Sub UpdateMailOutOriginalDocument(ByVal mailId As Guid, ByVal documentId As Guid)
      Dim mailOuts As MailOutDS = BO.MailOutBO.GetById(mailId)
      If mailOuts.MailOut.Count > 0 Then
        mailOuts.MailOut(0).original_document_id = documentId
        BO.MailOutBO.Update(mailOuts, Nothing, Nothing)
      End If
    End Sub

    ''' <summary>
    ''' Returns the mail_id and the number text to print. A Guid.Empty key means no record was kept,
    ''' and the value is then the underscore placeholder.
    ''' </summary>
    Private Function CreateMailOut(ByVal originalDocumentId As Guid, ByVal documentName As String, ByVal sendDate As Date, ByVal documentId As Guid) As KeyValuePair(Of Guid, String)
      Dim result As KeyValuePair(Of Guid, String) = Nothing
      Dim sender As String = String.Empty
      Dim senderAddress As String = String.Empty
      Dim contactCount As Integer = 1
      Dim contactSelected As Boolean = True

      If sender Is Nothing OrElse senderAddress Is Nothing Then
        Return result
      End If

      ' The next number is fetched before the record is created, and it is this number that the
      ' record is saved with.
      Dim mailNumber As String = BO.MailOutBO.GetNextMailNumber(mManagerProcedureId, Nothing)
      Dim mailOuts As New MailOutDS()
      Dim mailOutRow As MailOutDS.MailOutRow = BO.MailOutBO.NewMailOutRow(mailOuts)

      mailOutRow.manproc_id = mManagerProcedureId
      mailOutRow.is_list = False
      mailOutRow.document_name = documentName
      mailOutRow.send_date = sendDate.Date
      mailOutRow.mail_number = mailNumber
      mailOutRow.Setreceipt_dateNull()
      If originalDocumentId <> Guid.Empty Then
        mailOutRow.original_document_id = originalDocumentId
      Else
        mailOutRow.Setoriginal_document_idNull()
      End If
      mailOutRow.sender = sender
      mailOutRow.sender_address = senderAddress
      mailOutRow.include_report = False

      Dim createdId As Guid

      ' Picks type_request from the document id: the first two TplDocumentID values give 1, the
      ' third gives 2, the fourth gives 3 and any other gives 0. For example, a generator for
      ' TplDocumentID 2 stores "2".
      Select Case documentId
        Case DBCommon.GetGuid(CType(0, DBCommon.TplDocumentID)), DBCommon.GetGuid(CType(1, DBCommon.TplDocumentID))
          DBCommon.SetDbValue(mailOutRow, "type_request", CStr(1), DBCommon.DBTypeEnum.Integer)
        Case DBCommon.GetGuid(CType(2, DBCommon.TplDocumentID))
          DBCommon.SetDbValue(mailOutRow, "type_request", CStr(2), DBCommon.DBTypeEnum.Integer)
        Case DBCommon.GetGuid(CType(3, DBCommon.TplDocumentID))
          DBCommon.SetDbValue(mailOutRow, "type_request", CStr(3), DBCommon.DBTypeEnum.Integer)
        Case Else
          DBCommon.SetDbValue(mailOutRow, "type_request", CStr(0), DBCommon.DBTypeEnum.Integer)
      End Select

      mailOuts.MailOut.AddMailOutRow(mailOutRow)
      ' The placeholder result is set before Create, so it is what is returned if no dialog
      ' changes it.
      result = New KeyValuePair(Of Guid, String)(mailOutRow.mail_id, "________________")
      createdId = BO.MailOutBO.Create(mailOuts)

      ' AndAlso binds tighter than OrElse, so this reads as "setting off, or setting on and a
      ' contact selected".
      If Not Settings.Instance.ASomeContactInPackage OrElse Settings.Instance.ASomeContactInPackage AndAlso contactSelected Then
        If contactCount = 1 AndAlso createdId <> Guid.Empty Then
          ' With one contact and a saved record, the properties dialog is shown over mOwnerForm.
          ' OK keeps the record with the number typed there; any other result deletes it and
          ' clears the key.
          Using propsForm As New Global.MailOutProps.MailOutPropsForm(mManagerProcedureId, createdId, Guid.Empty, Nothing, False, True, Nothing, 0)
            If propsForm.ShowDialog(mOwnerForm) = DialogResult.OK Then
              result = New KeyValuePair(Of Guid, String)(mailOutRow.mail_id, propsForm.txtMailNumber.Text)
            Else
              BO.MailOutBO.Delete(createdId)
              result = New KeyValuePair(Of Guid, String)(Guid.Empty, "________________")
            End If
          End Using
        End If
      Else
        result = New KeyValuePair(Of Guid, String)(mailOutRow.mail_id, mailNumber)
        ' Only this branch writes a creation log entry.
        LogMailOutCreated(mailOutRow)
      End If

      Return result
    End Function

    Private Sub LogMailOutCreated(ByVal mailOutRow As MailOutDS.MailOutRow)
      Dim logs As New LogsController()
      logs.AddLogsToRow(mailOutRow, "Создана запись ", DescribeMailOut(mailOutRow), mUserId, mManagerProcedureId)
      logs.SaveLogsToDB(Nothing)
    End Sub

    ''' <summary>
    ''' Builds a single comma-separated line of number, document name, recipient and send date. The
    ''' report wording is added only when include_report is set.
    ''' </summary>
    Public Function DescribeMailOut(ByVal mailOutRow As MailOutDS.MailOutRow) As String
      Dim description As String = String.Empty
      description = description & "Номер исх. " & mailOutRow.mail_number
      description = description & ", " & mailOutRow.document_name
      description = description & ", получатель " & mailOutRow.sender
      description = description & ", дата отправки " & mailOutRow.send_date.ToShortDateString()
      If mailOutRow.include_report Then
        description &= ", установлен признак отображения в отчёте"
        description = description & ", формулировка для отчёта: """ & mailOutRow.report_string & """"
      End If
      Return description
    End Function

  End Class

End Namespace
