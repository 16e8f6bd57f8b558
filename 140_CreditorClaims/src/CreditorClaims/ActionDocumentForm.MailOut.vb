' Copies documents from this form's procedure into the mail registers: the outgoing register
' (MailOut) and the "other correspondence" register (MailOther). Each create method looks for an
' earlier copy of the same original document and asks before replacing it. It then fills one row
' in a fresh dataset and persists it through the business object. When the recipient delivery id
' is 1 it opens the register's edit dialog, and cancelling that dialog deletes the new record
' again. The result is a MailOutResult carrying the new mail id and a mail number, or an
' underscore placeholder when no number was confirmed. DescribeMailOut and WriteCreationLog turn
' an outgoing row into a log entry; the remaining helpers supply register names and read
' archive-grid selections.
Imports System.Text.RegularExpressions
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports App.Tuples

Namespace CreditorClaims
  Partial Public Class ActionDocumentForm
    Inherits System.Windows.Forms.Form

#Region "Поля и свойства"

    ''' <summary>
    ''' True only when DocumentId, converted to a long, is one of a fixed list of ids; the list
    ''' includes the ranges 10550–10551 and 10596–10600. For example, 10598 gives True and 10549
    ''' gives False.
    ''' </summary>
    Protected ReadOnly Property IsRecepientCourt As Boolean
        Get
            Dim SendId = Util.ConvertGuidToLong(DocumentId)

            Select Case SendId
                Case 10050, 10163, 10257, 10422, 10446, 10550 To 10551, 10596 To 10600
                    Return True
                Case Else
                    Return False
            End Select
        End Get
    End Property

#End Region

#Region "Вкладка 'Отправленные документы'"

    ' In : RecepientDeliveryID - в случае необходимости открывает редактирование отправки
    Private Function CreateMailOutDocument( _
        ByVal originalDocumentId As Guid, _
        ByVal senderName As String, _
        ByVal senderAddress As String, _
        ByVal DocumentName As String, _
        ByVal SendDate As Date, _
        ByVal RecepientDeliveryID As Integer, _
        ByVal documentTypeId As Guid, _
        Optional ByVal allowMailOutForm As Boolean = True) As MailOutResult

      ' Stays Nothing, and is returned as Nothing, when a sender argument is missing or when the
      ' user declines to replace an existing copy.
      Dim res As MailOutResult = Nothing
      If senderName Is Nothing _
        OrElse senderAddress Is Nothing _
      Then Exit Function

      Dim createMailOutRecord As Boolean = True

      ' A non-empty id means this original document already has a record in the outgoing register.
      Dim id As Guid = MailOutBO.FindDocument(originalDocumentId)

      If id <> Guid.Empty Then
        ' Такая цепочка уже есть в реестре
        If Alert.YesNo(Me, _
            "Документ «" & DocumentName & "» (дата создания: " & SendDate & ") уже перенесён в реестр " _
            & GetRegistryName(2) _
            & "." & vbCrLf & vbCrLf & "Заменить его?") Then
          ' The old record is deleted before the new one is built, so the register never holds two
          ' copies of the same original.
          MailOutBO.Delete(id)
        Else
          createMailOutRecord = False
        End If
      End If


      If createMailOutRecord Then

        ' The number is fetched before the record exists; it is only returned directly on the
        ' no-dialog branch further down.
        Dim MailNumber As String = MailOutBO.GetNextMailNumber(_managerProcedureId, Nothing)
        Dim ds As New MailOutDS
        Dim dr As MailOutDS.MailOutRow = MailOutBO.NewMailOutRow(ds)
        Dim dt As MailOutDS.MailOutDataTable = ds.MailOut

        DBCommon.SetDbValue(dr, "manproc_id", Util.FormatGuid(_managerProcedureId), DBCommon.DBTypeEnum.Guid)
        DBCommon.SetDbValue(dr, "is_list", "False", DBCommon.DBTypeEnum.Boolean)

        ' For this one document type the stored name is a fixed text, and the caller's
        ' DocumentName is ignored.
        If documentTypeId.Equals(New Guid("0000294B-0000-0000-0000-000000000000")) Then
            DBCommon.SetDbValue(dr, "document_name", "Ходатайство об истребовании у должника документов и сведений об имеющемся имуществе", DBCommon.DBTypeEnum.String)
        Else
            DBCommon.SetDbValue(dr, "document_name", DocumentName, DBCommon.DBTypeEnum.String)
        End If

        DBCommon.SetDbValue(dr, "send_date", Util.GetDate(SendDate.Date, Util.DateFormat.Short), DBCommon.DBTypeEnum.[Date])
        DBCommon.SetDbValue(dr, "mail_number", MailNumber, DBCommon.DBTypeEnum.String)
        DBCommon.SetDbValue(dr, "receipt_date", String.Empty, DBCommon.DBTypeEnum.String)

        DBCommon.SetDbValue(dr, "original_document_id", Util.FormatGuid(originalDocumentId), DBCommon.DBTypeEnum.Guid)

        DBCommon.SetDbValue(dr, "sender", senderName, DBCommon.DBTypeEnum.String)
        DBCommon.SetDbValue(dr, "sender_address", senderAddress, DBCommon.DBTypeEnum.String)

        Dim ma As Guid
        Dim sbStr As New System.Text.StringBuilder

        ' The report wording is chosen per document type and ends with the recipient name. Any
        ' other type leaves the builder empty, so include_report becomes False below.
        If documentTypeId.Equals(New Guid("00002949-0000-0000-0000-000000000000")) Then
            sbStr.Append("Направлено ходатайство об истребовании доказательств у третьих лиц в ")
            sbStr.Append(senderName)

        ElseIf documentTypeId.Equals(New Guid("0000294A-0000-0000-0000-000000000000")) Then

            sbStr.Append("Направлено ходатайство об истребовании у должника документов и сведений ")
            sbStr.AppendFormat("об имеющемся имуществе в {0}", senderName)

        ElseIf documentTypeId.Equals(New Guid("0000294B-0000-0000-0000-000000000000")) Then

            sbStr.Append("Направлено ходатайство об истребовании у должника банковских карт, ")
            sbStr.Append("ценных бумаг, товарно-материальных ценностей и иных ценностей, ")
            sbStr.AppendFormat("документов и сведений об имеющемся имуществе в {0}", senderName)

        End If

        If sbStr.Length > 0 Then
            DBCommon.SetDbValue(dr, "include_report", True, DBCommon.DBTypeEnum.Boolean)
            DBCommon.SetDbValue(dr, "report_string", sbStr.ToString, DBCommon.DBTypeEnum.String)
        Else
            DBCommon.SetDbValue(dr, "include_report", False, DBCommon.DBTypeEnum.Boolean)
        End If

        ' Sets the request type from the template id: third party, rights, sale intention or none.
        ' The regex check and ApplyRequestDefaults run afterwards and can overwrite this value.
        Select Case documentTypeId
            Case DBCommon.GetGuid(DBCommon.TplDocumentID.MhkbI),
                 DBCommon.GetGuid(DBCommon.TplDocumentID.MhkbII)
                DBCommon.SetDbValue(dr, "type_request", DBCommon.RequestTypeEnum.Third, DBCommon.DBTypeEnum.SmallInt)
            Case DBCommon.GetGuid(DBCommon.TplDocumentID.UvedomlenieOPeredacheMnojjestvennyxPrav)
                DBCommon.SetDbValue(dr, "type_request", DBCommon.RequestTypeEnum.Right, DBCommon.DBTypeEnum.SmallInt)
            Case DBCommon.GetGuid(DBCommon.TplDocumentID.NotificationAboutIntentionsToSal)
                DBCommon.SetDbValue(dr, "type_request", DBCommon.RequestTypeEnum.SaleIntention, DBCommon.DBTypeEnum.SmallInt)
            Case Else
                DBCommon.SetDbValue(dr, "type_request", DBCommon.RequestTypeEnum.None, DBCommon.DBTypeEnum.SmallInt)
        End Select

        ' A case-insensitive match on a name beginning with "ходатайство" forces the Approach
        ' request type. The fixed name stored for type 294B starts with that word, so that type
        ' always ends up as Approach.
        Dim mozgnew As Regex = New Regex("^ходатайство", RegexOptions.IgnoreCase)
        Dim dv = mozgnew.IsMatch(dr.document_name)
        If dv = True Then
            DBCommon.SetDbValue(dr, "type_request", CInt(DBCommon.RequestTypeEnum.Approach).ToString, DBCommon.DBTypeEnum.SmallInt)
        End If

        ' Runs last so that its debtor-request values replace the name, type, report text and
        ' recipient set above.
        ApplyRequestDefaults(dr, documentTypeId)

        ' The row must be in the table before Create, because Create persists the whole dataset.
        dt.AddMailOutRow(dr)

        ' Default result: the row's id plus an underscore placeholder. It is returned unchanged
        ' when no dialog is shown.
        res = New MailOutResult(dr.mail_id, "________________")

        ma = MailOutBO.Create(ds)

        ' The dialog path is taken unless the setting is on and the caller passed allowMailOutForm
        ' = False. Only the other path writes a creation log.
        If Not Settings.Instance.ASomeContactInPackage OrElse (Settings.Instance.ASomeContactInPackage AndAlso allowMailOutForm) Then
            ' The edit dialog opens only for delivery id 1 and a successfully created record. OK
            ' takes the number typed in the form; cancel deletes the record and returns an empty
            ' id.
            If RecepientDeliveryID = 1 AndAlso ma <> Guid.Empty Then
                Using M As New MailRegistryForms.MailOutForm(_managerProcedureId, ma, Guid.Empty, Guid.Empty, False, True, Nothing, 0)
                If M.ShowDialog(Me) = DialogResult.OK Then
                    res = New MailOutResult(dr.mail_id, M.txtMailNumber.Text)
                Else
                    MailOutBO.Delete(ma)
                    res = New MailOutResult(Guid.Empty, "________________")
                End If
                End Using
            End If
        Else
            res = New MailOutResult(dr.mail_id, MailNumber)
            WriteCreationLog(dr)
        End If

      End If

      Return res

    End Function

    ''' <summary>
    ''' Applies only to four fixed document types. For those it turns the row into a request to the
    ''' debtor: it sets the name, request type 13 and report text. It also replaces the sender and
    ''' address with the debtor's full name and postal address, read through AMAState.DebtorID. Rows
    ''' of any other type are left untouched.
    ''' </summary>
    Public Sub ApplyRequestDefaults(ByVal mDR As MailOutDS.MailOutRow, ByVal documentTypeId As Guid)

        If (New List(Of Guid) From {
                New Guid("0000288B-0000-0000-0000-000000000000"),
                New Guid("000028B1-0000-0000-0000-000000000000"),
                New Guid("00002970-0000-0000-0000-000000000000"),
                New Guid("00002971-0000-0000-0000-000000000000")}).Contains(documentTypeId) Then

            'Формируем строку-заголовок для отчета
            Dim deptor As DeptorDS.DeptorRow = DeptorBO.GetById(AMAState.DebtorID).Deptor(0)
            Dim RV As New RequestDescriptionBuilder(AMAState.ProcedureID, AMAState.ProcedureID)

            mDR.document_name = "Запрос должнику"
            mDR.type_request = 13 ' OBVEVO.Domain.PacketRequest.RequestTypeEnum.Debtor
            mDR.include_report = True
            mDR.report_string = RV.BuildRequestText(OBVEVO.Domain.PacketRequest.RequestTypeEnum.Debtor, String.Empty, String.Empty, RequestDescriptionBuilder.SpouseRelation.None, False, False)
            mDR.sender = StringUtils.FullName(deptor.first_name, deptor.middle_name, deptor.last_name)
            mDR.sender_address = StringUtils.GetFullAddress(deptor.post_index, deptor.region1, deptor.city, deptor.a_address)
        End If

    End Sub

    ''' <summary>
    ''' Builds a comma-separated line: outgoing number, document name, recipient and send date. When
    ''' include_report is set, it also adds the report flag and the quoted report wording.
    ''' </summary>
    Public Function DescribeMailOut(ByVal MDR As MailOutDS.MailOutRow) As String
      Dim stCaption As String = String.Empty

      stCaption &= "Номер исх. " & MDR.mail_number
      stCaption &= ", " & MDR.document_name
      stCaption &= ", получатель " & MDR.sender
      stCaption &= ", дата отправки " & MDR.send_date.ToShortDateString
      If MDR.include_report Then
        stCaption &= ", установлен признак отображения в отчёте"
        stCaption &= ", формулировка для отчёта: """ & MDR.report_string & """"
      End If


      Return stCaption

    End Function

    ''' <summary>
    ''' Adds one log entry for the current user and this procedure, with DescribeMailOut as its
    ''' text, and saves it to the database immediately.
    ''' </summary>
    Private Sub WriteCreationLog(ByVal _DR As MailOutDS.MailOutRow)
      Dim ls As New LogsController
      ls.AddLogsToRow(_DR, "Создана запись ", DescribeMailOut(_DR), WorkspaceState.CurrentUser.Id, _managerProcedureId)
      ls.SaveLogsToDB(Nothing)
    End Sub

#End Region

#Region "Вкладка 'Прочее'"

    ''' <summary>
    ''' Follows the same steps as CreateOtherMailDocument's outgoing counterpart, but against the
    ''' other-correspondence register (name 5). It has no sender fields, always uses the
    ''' Correspondence document type and opens MailPropertiesForm. It does not check settings and
    ''' writes no log.
    ''' </summary>
    Private Function CreateOtherMailDocument(ByVal originalDocumentId As Guid, ByVal DocumentName As String, ByVal SendDate As Date, ByVal RecepientDeliveryID As Integer) As MailOutResult
      Dim res As MailOutResult = Nothing

      Dim createMailOutRecord As Boolean = True

      Dim id As Guid = MailOtherBO.FindDocument(originalDocumentId)
      If id <> Guid.Empty Then
        ' Такая цепочка уже есть в реестре
        If Alert.YesNo(Me, _
            "Документ «" & DocumentName & "» (дата создания: " & SendDate.ToString & ") уже перенесён в реестр " _
            & GetRegistryName(5) _
            & "." & vbCrLf & vbCrLf & "Заменить его?") Then
          MailOtherBO.Delete(id)
        Else
          createMailOutRecord = False
        End If
      End If

      If createMailOutRecord Then
        ' The number comes back as a Long and is stored as its string form.
        Dim MailNumber As Long = MailOtherBO.GetNextMailNumber(_managerProcedureId)

        Dim ds As New MailOtherDS
        Dim dr As MailOtherDS.MailOtherRow = MailOtherBO.NewMailOtherRow(ds)
        Dim dt As MailOtherDS.MailOtherDataTable = ds.MailOther

        DBCommon.SetDbValue(dr, "manproc_id", Util.FormatGuid(_managerProcedureId), DBCommon.DBTypeEnum.Guid)
        DBCommon.SetDbValue(dr, "document_name", DocumentName, DBCommon.DBTypeEnum.String)
        DBCommon.SetDbValue(dr, "send_date", Util.GetDate(SendDate.Date, Util.DateFormat.Short), DBCommon.DBTypeEnum.[Date])
        DBCommon.SetDbValue(dr, "mail_number", MailNumber.ToString, DBCommon.DBTypeEnum.String)
        DBCommon.SetDbValue(dr, "original_document_id", Util.FormatGuid(originalDocumentId), DBCommon.DBTypeEnum.Guid)
        DBCommon.SetDbValue(dr, "document_type", CInt(DBCommon.OtherDocumentTypeEnum.Correspondence).ToString, DBCommon.DBTypeEnum.Integer)
        dt.AddMailOtherRow(dr)

        res = New MailOutResult(dr.mail_id, "________________")

        Dim m2 As Guid = MailOtherBO.Create(ds, Nothing)
        ' As in the outgoing case, cancelling the dialog deletes the just-created record and
        ' returns an empty id with the placeholder.
        If RecepientDeliveryID = 1 AndAlso m2 <> Guid.Empty Then
          Using M As New MailRegistryForms.MailPropertiesForm(_managerProcedureId, m2, DBCommon.MailOtherType.Correspondence, Guid.Empty, False)
          If M.ShowDialog(Me) = DialogResult.OK Then
            res = New MailOutResult(dr.mail_id, M.txtMailNumber.Text)
          Else
            MailOtherBO.Delete(m2)
            res = New MailOutResult(Guid.Empty, "________________")
          End If
          End Using
        End If
      End If

      Return res
    End Function

#End Region

#Region "Общие методы"

    ''' <summary>
    ''' Maps a register code to the register name used in the replace prompts; codes outside 1–5
    ''' give Nothing.
    ''' </summary>
    Private Function GetRegistryName(ByVal Type As Integer) As String
      Select Case Type
        Case 3
          Return "соглашений"
        Case 1
          Return "входящей корреспонденции"
        Case 2
          Return "исходящей корреспонденции"
        Case 4
          Return "приказов"
        Case 5
          Return "прочей корреспонденции"
        Case Else
          Return Nothing
      End Select
    End Function

    ''' <summary>
    ''' The register of an archive document is its document's mail_type; an untyped document goes
    ''' to the outgoing register when untypedAsOutgoing. The recipient starts empty for each document.
    ''' </summary>
    Private Sub FillArchiveMailInfo(item As CachedProcedureInfo, ByRef mailType As Integer, ByRef contact As String, ByRef address As String, untypedAsOutgoing As Boolean)
        ' Takes the first row returned for item.ReferenceId, so that id must resolve to an
        ' existing document.
        Dim document As DocumentDS.DocumentRow = DocumentBO.GetById(item.ReferenceId).Document(0)
        ' An untyped document that is not treated as outgoing gets 0.
        mailType = If(document.Ismail_typeNull, If(untypedAsOutgoing, CInt(DBCommon.TypeDocument.mail_out), 0), CInt(document.mail_type))
        contact = String.Empty
        address = String.Empty
    End Sub

    ''' <summary>
    ''' Collects every highlighted row and also the current row even when it is not highlighted. The
    ''' grid's DataSource must be a DataTable whose rows are DocumentArchiveRow, or the casts throw.
    ''' </summary>
    Private Function GetSelectedArchiveItems(ByVal pdgSender As DataGrid) As List(Of CachedProcedureInfo)
      Dim SelectedRows As New List(Of CachedProcedureInfo)

      With CType(pdgSender.DataSource, DataTable)
        For ls As Integer = 0 To .Rows.Count - 1
          If pdgSender.IsSelected(ls) OrElse pdgSender.CurrentRowIndex = ls Then
            Dim archiveRow As DocumentArchiveDS.DocumentArchiveRow = CType(.Rows(ls), DocumentArchiveDS.DocumentArchiveRow)
            ' The grid row index is stored first, alongside the archive row's fields.
            SelectedRows.Add(New CachedProcedureInfo(ls, archiveRow.row_id, archiveRow.document_name, archiveRow.d_name, archiveRow.type, archiveRow.last_updated, archiveRow.manproc_id, archiveRow.action_id, archiveRow.document_id, archiveRow.date_created))
          End If
        Next
      End With

      Return SelectedRows
    End Function

#End Region

  End Class
End Namespace
