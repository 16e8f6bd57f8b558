' Moves facsimile-signature parameter rows between the generation context's parameter cache, the
' form's internal data and a set of property tables, and resolves the mail type and addressee
' (name and address) for a document. ResolveDocumentParams gathers candidates from the document's
' bound name and address parameters (keys found through ResolveNameAddressParams), from judge rows
' in the cache, and from the creditor and debtor lists. It asks the user to pick one when more
' than one is collected. ApplyFacsimileParams removes judge rows from the cache or adds them back,
' so whether it last ran with True or False changes which judge values ResolveDocumentParams later
' reads from its copy of the cache.
Imports System.Runtime.CompilerServices

Imports log4net

Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.UI.Base
Imports OBVEVO.UI.Base.Controls
Imports ContactDS=OBVEVO.Data.ContactDS
Imports ContactOrgDS=OBVEVO.Data.ContactOrgDS
Imports DeptorDS=OBVEVO.Data.DeptorDS
Imports DocumentDS=OBVEVO.Data.DocumentDS
Imports ParamsDS=OBVEVO.Data.ParamsDS


Imports OBVEVO.Reports
Imports OBVEVO.AMACommon

Namespace ManagerProcedureForms
Partial Public Class ActionEditForm
    Inherits System.Windows.Forms.Form


#Region "Копия параметров"
    ''' <summary>
    ''' With addManagerSign False, the judge address, judge name and linkservices rows are moved
    ''' from the cache into _internalData.Props, and the three signature rows are stripped from each
    ''' table in paramFolders. With True, those rows are copied back and the signature rows are
    ''' rebuilt from them. Every failure is logged and swallowed, so callers never see an exception.
    ''' </summary>
    Private Sub ApplyFacsimileParams(ByVal addManagerSign As Boolean, Optional ByRef paramFolders As System.Collections.ArrayList = Nothing)
        ' The outer Try covers the cache moves; each per-table step has its own Try, so one bad
        ' table does not stop the remaining ones.
        Try

            If addManagerSign = False Then
                Dim managerProcedureListCopiedDataRow As InternalDS.PropsRow = _generationContext.paramCache.Props.FirstOrDefault(Function(prow) prow.datasource = EditorConst.JudgeAddressRecord)

                '//если в кэше загружались (НЕ БЫЛИ сохранены) ранее 
                '// параметры адреса выгружаем в dts для чтения пользователю
                If managerProcedureListCopiedDataRow IsNot Nothing Then

                    If _internalData.Props.FirstOrDefault(Function(prow) prow.datasource = EditorConst.JudgeAddressRecord) Is Nothing Then
                        ' A new row is built from ItemArray because a DataRow can belong to only
                        ' one table, so the cached row itself cannot be added here.
                        CType(_internalData.Props, DataTable).Rows.Add(managerProcedureListCopiedDataRow.ItemArray)
                    End If


                    ' The row is removed from the cache even when _internalData already had one,
                    ' so the document's own row is kept and the cached copy is discarded.
                    _generationContext.paramCache.Props.RemovePropsRow(managerProcedureListCopiedDataRow)
                End If

                Dim bankCardNumsCopiedDataRow As InternalDS.PropsRow = _generationContext.paramCache.Props.FirstOrDefault(Function(prow) prow.datasource = EditorConst.JudgeNameRecord)
                '//если в кэше загружались (НЕ БЫЛИ сохранены) ранее параметры фамилии судьи
                '// параметры выгружаем в dts для чтения пользователю
                If bankCardNumsCopiedDataRow IsNot Nothing Then
                    If _internalData.Props.FirstOrDefault(Function(prow) prow.datasource = EditorConst.JudgeNameRecord) Is Nothing Then
                        CType(_internalData.Props, DataTable).Rows.Add(bankCardNumsCopiedDataRow.ItemArray)
                    End If
                    _generationContext.paramCache.Props.RemovePropsRow(bankCardNumsCopiedDataRow)
                End If
                '//копируем параметры из кэша контрола в контекст контрола
                Dim linkServicestCopiedDataRow As InternalDS.PropsRow = _generationContext.paramCache.Props.FirstOrDefault(Function(prow) prow.datasource = "linkservices")
                If linkServicestCopiedDataRow IsNot Nothing Then

                    If _internalData.Props.FirstOrDefault(Function(prow) prow.datasource = "linkservices") Is Nothing Then
                        CType(_internalData.Props, DataTable).Rows.Add(linkServicestCopiedDataRow.ItemArray)
                    End If
                    _generationContext.paramCache.Props.RemovePropsRow(linkServicestCopiedDataRow)
                End If

                '//удаляем параметры факсимиле
                If paramFolders IsNot Nothing Then


                    ' Each entry is cast to PropsDataTable; an entry of another type throws inside
                    ' the inner Try, is logged, and the loop moves on.
                    For Each vVar In paramFolders
                        Try
                            Dim rowOwner As InternalDS.PropsDataTable = CType(vVar, InternalDS.PropsDataTable)
                            If rowOwner.FirstOrDefault(Function(r) r.datasource = "bosssignature") IsNot Nothing Then


                                ' Only the first row of each signature datasource is removed; any
                                ' further duplicates stay in the table.
                                rowOwner.RemovePropsRow(rowOwner.FirstOrDefault(Function(r) r.datasource = "bosssignature"))

                            End If

                            If rowOwner.FirstOrDefault(Function(r) r.datasource = "bosspostsignature") IsNot Nothing Then

                                rowOwner.RemovePropsRow(rowOwner.FirstOrDefault(Function(r) r.datasource = "bosspostsignature"))

                            End If

                            If rowOwner.FirstOrDefault(Function(r) r.datasource = "elemsignature") IsNot Nothing Then


                                rowOwner.RemovePropsRow(rowOwner.FirstOrDefault(Function(r) r.datasource = "elemsignature"))

                            End If

                        Catch ex As Exception
                            _log.ErrorFormat("Ошибка при удалении параметра факсимиле подписи АУ: {0}", ex)
                        End Try
                    Next

                End If

            Else
                ' The document's judge name, judge address and linkservices rows are copied back
                ' to the cache and into every table in paramFolders.
                Dim bankCardNumsCopiedDataRow As InternalDS.PropsRow = _internalData.Props.FirstOrDefault(Function(prow) prow.datasource = EditorConst.JudgeNameRecord)

                Dim addressCardNumsCopiedDataRow As InternalDS.PropsRow = _internalData.Props.FirstOrDefault(Function(prow) prow.datasource = EditorConst.JudgeAddressRecord)

                Dim linkServicestCopiedDataRow As InternalDS.PropsRow = _internalData.Props.FirstOrDefault(Function(prow) prow.datasource = "linkservices")
                '// если в текущем документе есть сохраненные данные по имени
                If bankCardNumsCopiedDataRow IsNot Nothing Then
                    '// возвращаем сохраненные значения в кэш
                    If _generationContext.paramCache.Props.FirstOrDefault(Function(prow) prow.datasource = EditorConst.JudgeNameRecord) Is Nothing Then

                        ' Nothing is removed from _internalData in this branch, so afterwards the
                        ' rows exist both in the document data and in the cache.
                        CType(_generationContext.paramCache.Props, DataTable).Rows.Add(bankCardNumsCopiedDataRow.ItemArray)
                    End If


                End If
                '// если в текущем документе есть сохраненные данные по адресу
                If addressCardNumsCopiedDataRow IsNot Nothing Then
                    '// возвращаем сохраненные значения в кэш
                    If _generationContext.paramCache.Props.FirstOrDefault(Function(prow) prow.datasource = EditorConst.JudgeAddressRecord) Is Nothing Then

                        CType(_generationContext.paramCache.Props, DataTable).Rows.Add(addressCardNumsCopiedDataRow.ItemArray)
                    End If

                End If

                If linkServicestCopiedDataRow IsNot Nothing Then
                    '// возвращаем сохраненные значения в кэш
                    If _generationContext.paramCache.Props.FirstOrDefault(Function(prow) prow.datasource = "linkservices") Is Nothing Then

                        CType(_generationContext.paramCache.Props, DataTable).Rows.Add(linkServicestCopiedDataRow.ItemArray)
                    End If

                End If


                If paramFolders IsNot Nothing Then
                    For Each va In paramFolders
                        Try
                            Dim dtProps As InternalDS.PropsDataTable = CType(va, InternalDS.PropsDataTable)

                            ' Signature rows are clones of the three document rows with only
                            ' datasource rewritten: judge name becomes bosssignature, judge
                            ' address becomes elemsignature, linkservices becomes
                            ' bosspostsignature. A table that already has a signature row keeps
                            ' it.
                            If dtProps.FirstOrDefault(Function(r) r.datasource = "bosssignature") Is Nothing Then
                                If bankCardNumsCopiedDataRow IsNot Nothing Then

                                    ' The row returned by Rows.Add is cast to the typed row so
                                    ' that its datasource can be renamed after insertion.
                                    CType(dtProps.Rows.Add(bankCardNumsCopiedDataRow.ItemArray), InternalDS.PropsRow).datasource = "bosssignature"
                                End If
                            End If


                            If dtProps.FirstOrDefault(Function(r) r.datasource = "elemsignature") Is Nothing Then
                                If addressCardNumsCopiedDataRow IsNot Nothing Then

                                    CType(dtProps.Rows.Add(addressCardNumsCopiedDataRow.ItemArray), InternalDS.PropsRow).datasource = "elemsignature"
                                End If
                            End If

                            If dtProps.FirstOrDefault(Function(r) r.datasource = "bosspostsignature") Is Nothing Then
                                If linkServicestCopiedDataRow IsNot Nothing Then

                                    CType(dtProps.Rows.Add(linkServicestCopiedDataRow.ItemArray), InternalDS.PropsRow).datasource = "bosspostsignature"
                                End If
                            End If

                        Catch ex As Exception

                            _log.ErrorFormat("Ошибка при добавлении параметра факсимиле подписи АУ: {0}", ex)
                        End Try
                    Next


                End If

            End If

        Catch ex As Exception
            _log.ErrorFormat("Ошибка при работе с факсимиле подписи АУ: {0}", ex)
        End Try

    End Sub

#End Region


    ''' <summary>
    ''' определение типа отправки, имени и адреса адресата для текущего документа
    ''' </summary>
    Private Function ResolveDocumentParams(ByVal documentId As Guid, ByVal CreditorId As Guid, ByVal props As InternalDS.PropsDataTable, ByRef mailType As Int32, ByRef _CreditorNames As String, ByRef creditorAddress As String, ByRef idRecord As String, ByRef bankSelectCreditor As String) As Boolean

        ' These hold the lowercase datasource.dataname keys of the parameters bound to the
        ' document; they stay empty when the document binds none or is a word or excel template.
        Dim nameCopiedFieldName As String = String.Empty
        Dim addressCopiedFieldName As String = String.Empty

        ' True only when a document-bound or judge name/address pair was complete and offered;
        ' creditor and debtor entries and the dialog outcome do not affect it.
        Dim returnValue As Boolean
        Dim doc As DocumentDS = DocumentBO.GetById(documentId)

        returnValue = False

        If doc.Document.Count > 0 Then
            With doc.Document(0)
                idRecord = .name
                If Not .Ismail_typeNull Then
                    ' Example: a mail_type of 3 gives 3, while 0 or a null field both give 2.
                    mailType = CInt(.mail_type)

                    '// если из-за совместимости тип отправки не указан - ставим по-умолчанию - Почта России
                    If mailType = 0 Then
                        mailType = 2
                    End If
                Else
                    '// по-умолчанию - Почта России
                    mailType = 2
                End If

                ResolveNameAddressParams(documentId, nameCopiedFieldName, addressCopiedFieldName)
                ' For the preconstructed debtor name, the address comes from the debtor record
                ' looked up by CreditorId. The address key is cleared so the props loop cannot
                ' overwrite that address.
                If nameCopiedFieldName = "preconstructed.deptorname" Then
                    addressCopiedFieldName = String.Empty
                    creditorAddress = DeptorBO.GetDeptorAddress(CreditorId, Nothing, False)
                End If
            End With
        End If

        For Each rowProps As InternalDS.PropsRow In props
            ' The combined key always contains a dot, so an empty key never matches and the ByRef
            ' value stays as passed in. The comparison is exact and case-sensitive against keys
            ' that are already lowercased.
            Dim rowtSpou As String = rowProps.datasource + "." + rowProps.dataname
            If rowtSpou = addressCopiedFieldName Then
                creditorAddress = rowProps.value
            ElseIf rowtSpou = nameCopiedFieldName Then
                _CreditorNames = rowProps.value

            End If
        Next

        Dim paramManager As New AddresseeForm(idRecord, DateTime.Now)

        If Not String.IsNullOrEmpty(creditorAddress) AndAlso Not String.IsNullOrEmpty(_CreditorNames) Then

            paramManager.AddAddressee(_CreditorNames, creditorAddress)
            returnValue = True
        End If

        ' Judge rows in a copy of the cache override what the document gave: a judgename or
        ' judgeaddress row in column 2 (compared case-insensitively) replaces the name or address
        ' with its column 5 value.
        Dim param As InternalDS = CType(_generationContext.paramCache.Copy(), InternalDS)
        For Each propsRow As DataRow In param.Props.Rows

            Dim propsRowSource As String = CType(propsRow(2), String).ToLower()
            If propsRowSource = "judgeaddress" Then
                creditorAddress = propsRow(5).ToString()
            End If
            If propsRowSource = "judgename" Then
                _CreditorNames = propsRow(5).ToString()
            End If

        Next

        ' Either this check or the earlier one passing is enough for a True result.
        If Not String.IsNullOrEmpty(creditorAddress) AndAlso Not String.IsNullOrEmpty(_CreditorNames) Then

            paramManager.AddAddressee(_CreditorNames, creditorAddress)
            returnValue = True
        End If


        If _generationContext.arCIds.Count > 0 Then

            ' Entries carry the address as Key and the name as Value, which is why AddAddressee
            ' receives Value first.
            Dim creditorEntries As List(Of LabelValue) = GetCreditorEntries()
            For Each va In creditorEntries

                paramManager.AddAddressee(va.Value, va.Key)
            Next
            If creditorEntries.Count > 0 Then
                ' The first creditor's name is reported to the caller whether or not the user
                ' later picks that creditor.
                bankSelectCreditor = creditorEntries(0).Value
            End If

        End If

        If _generationContext.arDIds.Count > 0 Then
            Dim debitorEntries As List(Of LabelValue) = CollectDebitorEntries()
            For Each v In debitorEntries
                paramManager.AddAddressee(v.Value, v.Key)
            Next
        End If

        ' With one candidate or none, no dialog appears, and name and address keep the document or
        ' judge values even if the single candidate came from the creditor or debtor lists. A
        ' cancelled dialog clears both to Nothing while the return value stays as computed.
        If paramManager.AddresseeMap.Count > 1 Then
            If paramManager.ShowDialog() = DialogResult.OK Then
                _CreditorNames = paramManager.SelectedAddressee
                creditorAddress = paramManager.SelectedValue
            Else
                _CreditorNames = Nothing
                creditorAddress = Nothing
            End If

        End If
        paramManager.Dispose()

        Return returnValue
    End Function



    ''' <summary>
    ''' определение полных имен параметров имени и адреса, привязанных к документу
    ''' </summary>
    Private Sub ResolveNameAddressParams(ByVal documentId As Guid, ByRef nameParam As String, ByRef addressParam As String)
        ' The document is loaded again by id; if it is not found, neither ByRef output is touched.
        Dim copiedDoc As DocumentDS = DocumentBO.GetById(documentId)
        Dim nameParamDs As ParamsDS
        Dim isAllowedFileExt As Boolean = False

        If copiedDoc.Document.Count > 0 Then
            With copiedDoc.Document(0)
                '// если шаблон текстовый, исключаем параметры, т.к. поиск в них не работает
                If .extend.EndsWith("word") OrElse .extend.EndsWith("excel") Then
                    ' A template whose extension ends with word or excel skips both lookups below,
                    ' leaving the outputs unchanged.
                    isAllowedFileExt = True
                End If

                '// параметр имени, привязанный к документу
                If Not .Isr_nameNull AndAlso Not isAllowedFileExt Then

                    nameParamDs = ParamBO.GetByParamId(.r_name)
                    ' Both parts are lowercased, so a datasource Deptor with dataname Name gives
                    ' deptor.name, the form the caller compares against. A lookup with no rows
                    ' makes Params(0) throw, and nothing here or in the caller catches it.
                    nameParam = nameParamDs.Params(0).datasource.ToLower() + "." + nameParamDs.Params(0).dataname.ToLower()

                End If

                '// параметр адреса, привязанный к документу
                If Not .Isr_addrNull AndAlso Not isAllowedFileExt Then

                    nameParamDs = ParamBO.GetByParamId(.r_addr)
                    addressParam = nameParamDs.Params(0).datasource.ToLower() + "." + nameParamDs.Params(0).dataname.ToLower()

                End If
            End With
        End If

    End Sub

    ' загрузка данных всех кредиторов
    Private Function GetCreditorEntries() As List(Of LabelValue)
        ' Builds one entry for each creditor id in _generationContext.arCIds that has a matching
        ' name or claims parameter in the cache. Each entry pairs the contact's address (Key) with
        ' its full name (Value).
        Dim liArCIds As New List(Of LabelValue)()

        ' The suffix is taken from the dataname cell of the grid row at creditorRowNumber, so only
        ' cache rows for that numbered parameter count. With a suffix of 2, a source containing
        ' name2 matches, or claims2 for allcreditor.
        Dim numberSuffix As String = GetNumberSuffix(CStr(ctlParamGrid.Grid.DataRows(_generationContext.creditorRowNumber).Cells("dataname").Value))

        Dim cId As Guid
        Dim vId As String = Nothing
        Dim vValue As String = Nothing
        For Each cred In _generationContext.arCIds
            cId = CType(cred, Guid)
            vValue = Nothing
            vId = Nothing
            Dim contact As ContactDS = ContactBO.GetById(cId, Nothing, Nothing)
            ' Committing pending changes removes rows marked deleted before the copy is read,
            ' because reading a field of a deleted row throws.
            _generationContext.paramCache.Props.DataSet.AcceptChanges()
            Dim param As InternalDS = CType(_generationContext.paramCache.Copy(), InternalDS)
            For Each propsRow As DataRow In param.Props.Rows

                ' Column 2 is cut at its first dot and lowercased, so creditor.name2 yields
                ' creditor.
                Dim propsRowCred As String = CStr(propsRow(2)).Split("."c)(0).ToLower()

                If (propsRowCred = "creditor" OrElse propsRowCred = "allcreditor" OrElse propsRowCred = "deptorcreditor") AndAlso CStr(propsRow(2)).ToLower().IndexOf("name" & numberSuffix) > -1 Then
                    ' The values depend only on the contact, not on which row matched, so later
                    ' matches write the same values. Contact(0) throws if the id has no contact
                    ' record, and it is evaluated only when some row matches.
                    vValue = ContactBO.GetFullName(contact.Contact(0))
                    vId = ContactBO.GetContactAddress(cId)
                    Continue For
                End If

                If propsRowCred = "allcreditor" AndAlso CStr(propsRow(2)).ToLower().IndexOf("claims" & numberSuffix) > -1 Then
                    vValue = ContactBO.GetFullName(contact.Contact(0))
                    vId = ContactBO.GetContactAddress(cId)

                End If


            Next

            ' A creditor with no matching cache row gets no entry, so the list can be shorter than
            ' arCIds.
            If Not String.IsNullOrEmpty(vValue) OrElse Not String.IsNullOrEmpty(vId) Then
                liArCIds.Add(New LabelValue(vId, vValue))
            End If
        Next
        Return liArCIds
    End Function


End Class
End Namespace
