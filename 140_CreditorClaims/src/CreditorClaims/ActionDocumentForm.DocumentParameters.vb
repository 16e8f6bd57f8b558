' Builds the recipient and signature parameters that ActionDocumentForm needs before generating a
' document. SyncSignatureParameters moves rows between InternalData.Props, the shared
' _generationContext.paramCache and any tables the caller passes in propsList.
' FillDocumentParameters collects candidate addressees in a fixed order, lets the user pick one
' when there is more than one, and returns the choice through ByRef arguments. The candidates come
' from the document's own recipient parameters (via ResolveParameterNames), judge rows in the
' cache, creditor contacts (BuildCreditorContacts) and debtor debts (BuildDebtorContacts). The
' creditor and debtor builders read _generationContext and ctlParamGrid, so those must be filled
' before FillDocumentParameters runs.
#Region "IMports"

Imports GARTARO.Common
Imports GARTARO.CreditorMeetings.Core
Imports GARTARO.Domain
Imports AMA.UIBase
Imports GARTARO.Common.CS
Imports AMA.WebForms
Imports AMA.ManagerTask
Imports OBVEVO.Common
Imports OBVEVO.Common.Tree
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Domain
Imports OBVEVO.Reports
Imports OBVEVO.Reports.UI.ReportPreviewPersonal
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports OBVEVO.Common.UI.Handlers
Imports System.Data.OleDb

#End Region

Namespace CreditorClaims
    Partial Public Class ActionDocumentForm
        Inherits Form

#Region "Properties"

#End Region

#Region "Methods"

#Region "Public"

#End Region

#Region "Protected"

#End Region

#Region "Private"
        ''' <summary>
        ''' Факсимиле подписи АУ
        ''' </summary>
        Private Sub SyncSignatureParameters(ByVal addSignature As Boolean, Optional ByRef propsList As ArrayList = Nothing)

            ' addSignature picks the direction. When it is False, the managefax and judge rows leave the
            ' cache and the manage, fax and judge address rows are stripped from each table in
            ' propsList. When it is True, the manage, fax and judge address rows from InternalData
            ' are copied into the cache and into each table.
            Try
                ' Each row is looked up by its datasource and dataname pair, and the same pair is
                ' used to check whether the destination already has it, so repeated calls add no
                ' second copy.
                If addSignature = False Then
                    Dim faxRow = _generationContext.paramCache.Props.FirstOrDefault(Function(ch) ch.datasource = "officesign" And
                                                                   ch.dataname = "managefax")
                    If faxRow IsNot Nothing Then
                        ' The row's values are kept in InternalData before removal, but only if
                        ' InternalData has no row with the same pair yet.
                        If InternalData.Props.FirstOrDefault(Function(ch) ch.datasource = "officesign" And
                                                                 ch.dataname = "managefax") Is Nothing Then InternalData.Props.Rows.Add(faxRow.ItemArray)
                        ' ItemArray was copied into a new row above, so removing the original from
                        ' the cache does not lose its values.
                        _generationContext.paramCache.Props.RemovePropsRow(faxRow)
                    End If

                    Dim judgeAddressRow = _generationContext.paramCache.Props.FirstOrDefault(Function(ch) ch.datasource = "judge" And
                                                                   ch.dataname = "address")
                    If judgeAddressRow IsNot Nothing Then
                        If InternalData.Props.FirstOrDefault(Function(ch) ch.datasource = "judge" And
                                                                 ch.dataname = "address") Is Nothing Then InternalData.Props.Rows.Add(judgeAddressRow.ItemArray)
                        _generationContext.paramCache.Props.RemovePropsRow(judgeAddressRow)
                    End If

                    Dim judgeNameRow = _generationContext.paramCache.Props.FirstOrDefault(Function(ch) ch.datasource = "judge" And
                                                                   ch.dataname = "name")
                    If judgeNameRow IsNot Nothing Then
                        If InternalData.Props.FirstOrDefault(Function(ch) ch.datasource = "judge" And
                                                                 ch.dataname = "name") Is Nothing Then InternalData.Props.Rows.Add(judgeNameRow.ItemArray)
                        _generationContext.paramCache.Props.RemovePropsRow(judgeNameRow)
                    End If

                    ' Only the manage, fax and judge address rows are stripped here. The managefax
                    ' and judge name rows were handled in the cache alone.
                    If propsList IsNot Nothing Then
                        For Each item In propsList
                            Try
                                ' An item that is not a PropsDataTable throws on this cast. The
                                ' inner Catch logs it, and the loop goes on with the next item.
                                Dim table = CType(item, InternalDS.PropsDataTable)
                                If table.FirstOrDefault(Function(ch) ch.datasource = "officesign" And
                                                                    ch.dataname = "manage") IsNot Nothing Then table.RemovePropsRow(table.FirstOrDefault(Function(ch) ch.datasource = "officesign" And
                                                                    ch.dataname = "manage"))
                                If table.FirstOrDefault(Function(ch) ch.datasource = "officesign" And
                                                                    ch.dataname = "fax") IsNot Nothing Then table.RemovePropsRow(table.FirstOrDefault(Function(ch) ch.datasource = "officesign" And
                                                                    ch.dataname = "fax"))
                                If table.FirstOrDefault(Function(ch) ch.datasource = "judge" And
                                                                    ch.dataname = "address") IsNot Nothing Then table.RemovePropsRow(table.FirstOrDefault(Function(ch) ch.datasource = "judge" And
                                                                    ch.dataname = "address"))
                            Catch ex As Exception
                                _logger.ErrorFormat("Ошибка при удалении параметра факсимиле подписи АУ: {0}", ex)
                            End Try
                        Next
                    End If

                Else

                    ' These three lookups run once. The same rows are then copied into the cache
                    ' and into every table in propsList.
                    Dim source = InternalData.Props.FirstOrDefault(Function(cp) cp.datasource = "officesign" And
                                                             cp.dataname = "manage")
                    ' A missing row leaves its variable as Nothing. The guards below then skip
                    ' that row in both the cache and the tables.
                    Dim FAX = InternalData.Props.FirstOrDefault(Function(cp) cp.datasource = "officesign" And
                                                             cp.dataname = "fax")
                    Dim judge = InternalData.Props.FirstOrDefault(Function(cp) cp.datasource = "judge" And
                                                             cp.dataname = "address")

                    ' Rows.Add with an ItemArray creates a new row in the cache, so the cache and
                    ' InternalData never share a DataRow instance.
                    If source IsNot Nothing Then
                        If _generationContext.paramCache.Props.FirstOrDefault(Function(cp) cp.datasource = "officesign" And
                                                                             cp.dataname = "manage") Is Nothing Then _generationContext.paramCache.Props.Rows.Add(source.ItemArray)
                    End If
                    If FAX IsNot Nothing Then
                        If _generationContext.paramCache.Props.FirstOrDefault(Function(cp) cp.datasource = "officesign" And
                                                                             cp.dataname = "fax") Is Nothing Then _generationContext.paramCache.Props.Rows.Add(FAX.ItemArray)
                    End If
                    If judge IsNot Nothing Then
                        If _generationContext.paramCache.Props.FirstOrDefault(Function(cp) cp.datasource = "judge" And
                                                                             cp.dataname = "address") Is Nothing Then _generationContext.paramCache.Props.Rows.Add(judge.ItemArray)
                    End If

                    If propsList IsNot Nothing Then
                        For Each item In propsList
                            Try
                                ' As in the removal branch, a failed cast or add affects only this
                                ' table.
                                Dim table = CType(item, InternalDS.PropsDataTable)
                                If table.FirstOrDefault(Function(ch) ch.datasource = "officesign" And
                                                                    ch.dataname = "manage") Is Nothing Then
                                    If source IsNot Nothing Then table.Rows.Add(source.ItemArray)
                                End If
                                If table.FirstOrDefault(Function(ch) ch.datasource = "officesign" And
                                                                    ch.dataname = "fax") Is Nothing Then
                                    If FAX IsNot Nothing Then table.Rows.Add(FAX.ItemArray)
                                End If
                                If table.FirstOrDefault(Function(ch) ch.datasource = "judge" And
                                                                    ch.dataname = "address") Is Nothing Then
                                    If judge IsNot Nothing Then table.Rows.Add(judge.ItemArray)
                                End If

                            Catch ex As Exception
                                _logger.ErrorFormat("Ошибка при добавлении параметра факсимиле подписи АУ: {0}", ex)
                            End Try
                        Next
                    End If

                End If
            Catch ex As Exception
                ' This outer handler catches failures in the cache and InternalData lookups. The
                ' method never throws to its caller.
                _logger.ErrorFormat("Ошибка при работе с факсимиле подписи АУ: {0}", ex)
            End Try
        End Sub

        ''' <summary>
        ''' Получение списка адресатов
        ''' </summary>
        Private Function FillDocumentParameters(ByVal id_document As Guid, id_contact As Guid, props As InternalDS.PropsDataTable, ByRef mail_type As Integer, ByRef cal_name As String, ByRef cal_address As String, ByRef name_descr As String, ByRef name_name As String) As Boolean
            ' Result becomes True only when the document-derived pair or the judge pair is added.
            ' Creditor and debtor entries leave it unchanged.
            Dim Result As Boolean
            Dim name_before = String.Empty
            Dim addr_before = String.Empty
            ' If no document is found, mail_type, name_descr and cal_address keep whatever values
            ' the caller passed in.
            Dim documentData = DocumentBO.GetById(id_document)
            Result = False

            ' Автоподстановка адресата и почтового адреса
            If documentData.Document.Count > 0 Then
                Dim document As DocumentDS.DocumentRow
                document = documentData.Document(0)

                name_descr = document.name

                ' A null or zero mail_type is stored as 2. For example, 0 gives 2 and 3 stays 3.
                If Not document.Ismail_typeNull Then
                    mail_type = CType(document.mail_type, Integer)
                    If mail_type = 0 Then
                        mail_type = 2
                    End If
                Else
                    mail_type = 2
                End If

                ' ResolveParameterNames fills name_before and addr_before with lower-cased
                ' "datasource.dataname" keys. It leaves them empty for word and excel documents.
                ResolveParameterNames(id_document, name_before, addr_before)

                ' For this key, addr_before is cleared so the props loop cannot overwrite the
                ' address taken from DeptorBO. The name can still be filled by the loop.
                If name_before = "preconstructed.deptorname" Then
                    addr_before = String.Empty
                    cal_address = DeptorBO.GetDeptorAddress(id_contact, Nothing, False)
                End If
                'END Автоподстановка адресата и почтового адреса
            End If


            ' paramName always contains a dot, so an empty name_before or addr_before never
            ' matches. The comparison is case-sensitive against the lower-cased keys.
            For Each propRow In props

                Dim paramName = propRow.datasource + "." + propRow.dataname

                ' If both keys are equal, only cal_address is set, because the ElseIf is skipped.
                If paramName = addr_before Then
                    cal_address = propRow.value
                ElseIf paramName = name_before Then
                    cal_name = propRow.value
                End If
            Next

            ' The form collects every candidate. It is shown only when it holds more than one
            ' entry.
            Dim addresseeForm = New AddresseeForm(name_descr, Date.Now)
            If Not String.IsNullOrEmpty(cal_address) And Not String.IsNullOrEmpty(cal_name) Then
                addresseeForm.AddAddressee(cal_name, cal_address)
                Result = True
            End If


            'Нужно добавлять в адресаты только нужно судей из основных параметров
            Dim paramsCopy = CType(_generationContext.paramCache.Copy(), InternalDS)
            ' The loop reads a copy of the cache, not the cache itself. The third column is
            ' compared in lower case, and the sixth column supplies the value. When several rows
            ' match, the last one wins.
            For Each row As DataRow In paramsCopy.Props.Rows
                Dim key = CStr(row(2)).ToLower

                ' If no judge rows exist, cal_address and cal_name keep the values from the
                ' document step, and the check below sees those values again.
                If key = "judgeaddress" Then
                    cal_address = row(5).ToString
                End If

                If key = "judgename" Then
                    cal_name = row(5).ToString
                End If
            Next
            If Not String.IsNullOrEmpty(cal_address) And Not String.IsNullOrEmpty(cal_name) Then
                addresseeForm.AddAddressee(cal_name, cal_address)
                Result = True
            End If
            ' Добавление кредитора, от которого создаётся письмо как адресата
            If _generationContext.arCIds.Count > 0 Then
                ' TextPair holds the address first and the name second, so the arguments are
                ' swapped here to pass the name first.
                Dim creditors = BuildCreditorContacts()
                For Each e In creditors
                    addresseeForm.AddAddressee(e.SecondText, e.FirstText)
                Next

                ' name_name receives the name of the first creditor that produced a pair, not its
                ' address.
                If creditors.Count > 0 Then name_name = creditors(0).SecondText
            End If

            ' Добавление должника, от которого создаётся письмо
            If _generationContext.arDIds.Count > 0 Then
                ' Debtor entries are added after creditor entries, so they appear later in the
                ' AddresseeMap.
                For Each y In BuildDebtorContacts()
                    addresseeForm.AddAddressee(y.SecondText, y.FirstText)
                Next
            End If

            ' выбор из списка адресатов если их больше одного
            If addresseeForm.AddresseeMap.Count > 1 Then
                ' With exactly one entry no dialog appears, and cal_name and cal_address keep the
                ' values set earlier in this method.
                If addresseeForm.ShowDialog() = DialogResult.OK Then
                    cal_name = addresseeForm.SelectedAddressee
                    cal_address = addresseeForm.SelectedValue
                Else
                    ' Cancelling clears both outputs, but Result still reports whether a document
                    ' or judge pair was added.
                    cal_name = Nothing
                    cal_address = Nothing
                End If
            End If
            ' A form shown with ShowDialog is not disposed when it closes, so it is disposed here
            ' explicitly.
            addresseeForm.Dispose()
            Return Result
        End Function

        ''' <summary>
        ''' Here recipientNameKey receives the lower-cased recipient-name key, not a group number.
        ''' </summary>
        Private Sub ResolveParameterNames(id_document As Guid, ByRef recipientNameKey As String, ByRef addr_name As String)

            ' The document is fetched again here, separately from FillDocumentParameters.
            Dim documentData = DocumentBO.GetById(id_document)
            Dim result As ParamsDS
            Dim isWordDoc As Boolean = False
            If documentData.Document.Count > 0 Then
                Dim doc = documentData.Document(0)

                ' For word and excel documents, both keys stay as the caller passed them.
                ' FillDocumentParameters passes empty strings.
                If doc.extend.EndsWith("word") OrElse doc.extend.EndsWith("excel") Then
                    isWordDoc = True
                End If

                ' Only the first row returned for each parameter id is used. Both datasource and
                ' dataname are lower-cased so they match the key format used by the callers.
                If Not doc.Isr_nameNull AndAlso Not isWordDoc Then
                    result = ParamBO.GetByParamId(doc.r_name)
                    recipientNameKey = result.Params.Item(0).datasource.ToLower + "." + result.Params.Item(0).dataname.ToLower
                End If
                If Not doc.Isr_addrNull AndAlso Not isWordDoc Then
                    result = ParamBO.GetByParamId(doc.r_addr)
                    addr_name = result.Params.Item(0).datasource.ToLower + "." + result.Params.Item(0).dataname.ToLower
                End If
            End If
        End Sub

        ''' <summary>
        ''' Заполнение адресанта из кредиторской задолжности
        ''' </summary>
        Private Function BuildCreditorContacts() As List(Of TextPair)
            Dim result As New List(Of TextPair)
            ' The suffix comes from the dataname cell of the grid row at creditorRowNumber. It is
            ' appended to "name" and "claims" in the substring tests below.
            Dim suffix = ExtractNumberSuffix(CStr(ctlParamGrid.Grid.DataRows(_generationContext.creditorRowNumber).Cells("dataname").Value))
            For Each item In _generationContext.arCIds
                Dim contactId As Guid = CType(item, Guid)
                Dim fullName As String = Nothing
                Dim address As String = Nothing

                ' The contact is loaded once per id. Its name and address are read only when a
                ' matching parameter row exists.
                Dim contactData = ContactBO.GetById(contactId, Nothing)

                ' AcceptChanges commits pending changes on the shared cache itself, not just on
                ' the copy. Rows removed earlier, for example by SyncSignatureParameters, then no
                ' longer exist, and reading them in the copy cannot fail on deleted rows.
                CType(_generationContext.paramCache, InternalDS).Props.DataSet.AcceptChanges()
                Dim paramsCopy = CType(_generationContext.paramCache.Copy(), InternalDS)

                For Each row As DataRow In paramsCopy.Props.Rows

                    ' The third column holds a dotted key. Its first segment, in lower case,
                    ' decides which checks apply.
                    Dim sourceName = CStr(row(2)).Split("."c)(0).ToLower
                    If sourceName = "creditor" Or sourceName = "allcreditor" Or sourceName = "deptorcreditor" Then
                        ' This is a substring test. With an empty suffix, "creditor.name" and
                        ' "creditor.fullname" both match, and with suffix "2", "creditor.name2"
                        ' matches.
                        If CStr(row(2)).ToLower.IndexOf("name" + suffix) > -1 Then
                            fullName = ContactBO.GetFullName(contactData.Contact.Item(0))
                            address = ContactBO.GetContactAddress(contactId)

                            ' Continue For moves to the next parameter row, not the next contact.
                            ' Later matching rows only set the same values again.
                            Continue For
                        End If
                    End If

                    ' The claims key is accepted only for the allcreditor source. creditor and
                    ' deptorcreditor rows need the name key.
                    If sourceName = "allcreditor" Then
                        If CStr(row(2)).ToLower.IndexOf("claims" + suffix) > -1 Then
                            fullName = ContactBO.GetFullName(contactData.Contact.Item(0))
                            address = ContactBO.GetContactAddress(contactId)
                            Continue For
                        End If
                    End If

                Next

                ' A contact is included if either its name or its address is non-empty. fullName
                ' and address are declared inside the loop, so each contact starts from Nothing.
                If Not String.IsNullOrEmpty(fullName) OrElse Not String.IsNullOrEmpty(address) Then
                    result.Add(New TextPair(address, fullName))
                End If
            Next
            Return result
        End Function

        ''' <summary>
        ''' This mirrors BuildCreditorContacts but reads debts instead of contacts. It returns pairs
        ''' in the same (address, name) order.
        ''' </summary>
        Private Function BuildDebtorContacts() As List(Of TextPair)
            Dim debtorName As String = String.Empty
            Dim address As String = String.Empty
            Dim result As New List(Of TextPair)
            ' The suffix is taken from the grid row at deptorRowNumber, which may differ from the
            ' creditor row.
            Dim suffix = ExtractNumberSuffix(CStr(ctlParamGrid.Grid.DataRows(_generationContext.deptorRowNumber).Cells("dataname").Value))

            For Each debtId As Guid In _generationContext.arDIds
                ' Only the first DeptorsDebt row of each result is read below.
                Dim debtData = DeptorDebtsBO.GetByID(debtId, Nothing)
                Dim paramsCopy = CType(_generationContext.paramCache.Copy(), InternalDS)
                For Each row As DataRow In paramsCopy.Props.Rows
                    ' Only rows whose key starts with the debitor segment are considered. This
                    ' cache copy is made without a prior AcceptChanges.
                    If CStr(row(2)).Split("."c)(0).ToLower = "debitor" Then
                        If CStr(row(2)).ToLower.IndexOf("name" + suffix) > -1 Then
                            debtorName = debtData.DeptorsDebt(0).DebitorName
                            ' This check is reached only after the name test has passed. With an
                            ' empty suffix, "debitor.name_tv_p" passes both tests and the name is
                            ' declined to the ablative case.
                            If CStr(row(2)).ToLower.IndexOf("name_tv_p" + suffix) > -1 Then
                                ' debtorName is re-read from the debt for each matching row, so
                                ' the last matching row decides whether the declined or the plain
                                ' form is kept.
                                debtorName = GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(debtorName, OBVEVO.Domain.Declension.Padezh.Ablative)
                            End If
                            address = debtData.DeptorsDebt(0).DebitorAddress
                        End If
                    End If
                Next
                ' debtorName and address are declared before the loop, not inside it.
                If Not String.IsNullOrEmpty(debtorName) OrElse Not String.IsNullOrEmpty(address) Then
                    result.Add(New TextPair(address, debtorName))
                End If
            Next

            ' The list may be empty. FillDocumentParameters then adds no debtor entries.
            Return result
        End Function

#End Region

#End Region

#Region "Handlers"

#End Region

    End Class

End Namespace
