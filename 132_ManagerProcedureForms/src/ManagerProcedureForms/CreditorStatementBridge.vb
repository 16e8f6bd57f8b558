' Links creditor statements to two dialogs: a revocation mark form and the EFRSB message data
' form. For the EFRSB path, OpenEfrsbDemandProps first makes sure a demand row exists for the
' statement and the ReceivingCreditorDemand2 message type. It then builds the form settings and
' the message model from the statement and that row, and shows the dialog. On OK it writes the
' edited model back, inserting or updating by row state, and returns the message number and date.
' SelectEfrsbDemandDSBy must run before the model builder and the save, since both read row 0 of
' the same dataset.
Imports GARTARO.AutomationEFRSB.Forms
Imports GARTARO.CreditorRegistry.Models

Namespace ManagerProcedureForms
    Public Class CreditorStatementBridge
        Implements GARTARO.CreditorRegistry.Models.IStatementPropsBridge

        Private Const MaxArbiterNameSize As Integer = 50
#Region "Методы связывающие компоненты вместе: схемы, при вызове будем выполнять согласно им сценарий."

#Region "Implements AMA.CreditorRegistry.Models.IStatementPropsBridge"

        ''' <summary>
        ''' Hands out the shared global connection itself; no new connection is opened, so callers
        ''' must not dispose it.
        ''' </summary>
        ReadOnly Property MainConnection As IDbConnection Implements IStatementPropsBridge.MainConnection
            Get
                Return OBVEVO.Data.DB.g_Connection
            End Get
        End Property

        ''' <summary>
        ''' Copies the three review fields into a separate ClaimReviewInfo, so cancelling the dialog
        ''' leaves the statement untouched and returns False.
        ''' </summary>
        Public Function OpenStatementRevocationProps(creditorStatement As CreditorStatementInfo, Optional owner As System.Windows.Forms.IWin32Window = Nothing) As Boolean Implements IStatementPropsBridge.OpenStatementRevocationProps
            Dim revocationMark As New ClaimReviewInfo
            revocationMark.ReviewSent = creditorStatement.ReviewSent
            revocationMark.DateReviewSent = creditorStatement.DateReviewSent
            revocationMark.StatedClaimAmount = creditorStatement.StatedClaimAmount

            ' The Using block disposes the form on both the OK and the cancel path.
            Dim statementRevocation As New RevocationMarkForm(revocationMark)
            Using statementRevocation
                If statementRevocation.ShowDialog(owner) = DialogResult.OK Then
                    revocationMark = statementRevocation.RevocationMarkData

                    creditorStatement.ReviewSent = revocationMark.ReviewSent
                    creditorStatement.DateReviewSent = revocationMark.DateReviewSent

                    ' A cleared amount in the form becomes 0 on the statement. For example,
                    ' Nothing from the form gives StatedClaimAmount = 0 rather than keeping the
                    ' old value.
                    If revocationMark.StatedClaimAmount.HasValue Then
                        creditorStatement.StatedClaimAmount = revocationMark.StatedClaimAmount.Value
                    Else
                        creditorStatement.StatedClaimAmount = 0
                    End If
                    Return True
                End If
            End Using
            Return False
        End Function

        Public Sub OpenEfrsbDemandById(creditorStatementId As Guid, dataConnection As IDbConnection, Optional owner As System.Windows.Forms.IWin32Window = Nothing)
            ' Loads the statement by id and delegates; the CreditorStatementEfrsbInfo returned by
            ' OpenEfrsbDemandProps is discarded here.
            Dim creditorStatement = GARTARO.CreditorRegistry.Controllers.StatementDataController.LoadStatementById(creditorStatementId, Nothing, Nothing)
            OpenEfrsbDemandProps(creditorStatement, dataConnection, owner)
        End Sub

        Public Function OpenEfrsbDemandProps(creditorStatement As CreditorStatementInfo, dataConnection As IDbConnection, Optional owner As System.Windows.Forms.IWin32Window = Nothing) As CreditorStatementEfrsbInfo Implements IStatementPropsBridge.OpenEfrsbDemandProps
            ' The returned dataset always holds at least one row, because a missing row is created
            ' in memory, so EfrsbDemand(0) below has a row to read.
            Dim efrsbDemandDS = SelectEfrsbDemandDSBy(creditorStatement.ManProcId, creditorStatement.Id, dataConnection)

            Dim AFormDataAboutMessageEfrsbSetting = CreateFor(creditorStatement)
            Dim dataAboutMessageEfrsb = CreateDataAboutMessageEfrsbBy(creditorStatement, efrsbDemandDS.EfrsbDemand(0))
            Dim messageSender As New Accounting.DemandMessageSender(creditorStatement.ManProcId, creditorStatement, owner)
            Dim formDataAboutMessageEfrsb As New GARTARO.AutomationEFRSB.Forms.FormDataAboutMessageEfrsb(dataAboutMessageEfrsb, messageSender, AFormDataAboutMessageEfrsbSetting)
            ' On cancel nothing is saved and Nothing is returned. A row created by
            ' SelectEfrsbDemandDSBy then stays only in memory.
            If formDataAboutMessageEfrsb.ShowDialog(owner) = DialogResult.OK Then
                Dim model = formDataAboutMessageEfrsb.GetDataInfo
                SaveEfrsbDemandToDB(model, efrsbDemandDS, creditorStatement, dataConnection)

                Dim efrsbDemandInfo As New CreditorStatementEfrsbInfo() With {
                    .MessageNumber = model.MessageNumber,
                    .PublicationDate = model.MessageDate
                }

                Return efrsbDemandInfo
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Builds settings bounded by WorkspaceState.MaxSupportDate and adds 50 to the form height.
        ''' It also adds two read-only lines: the creditor name and the claim sum formatted as
        ''' currency with a "руб." suffix.
        ''' </summary>
        Private Function CreateFor(creditorStatement As CreditorStatementInfo) As GARTARO.AutomationEFRSB.Forms.FormDataAboutMessageEfrsb.FormDataAboutMessageEfrsbSetting
            Dim AFormDataAboutMessageEfrsbSetting = New GARTARO.AutomationEFRSB.Forms.FormDataAboutMessageEfrsb.FormDataAboutMessageEfrsbSetting(WorkspaceState.MaxSupportDate) With {
                .InstructionNumber = Interop.Instruction.InstructionUrlIds.BlncRgstrCrdtrs,
                .AdditionalFormHeight = 50,
                .AdditionDataInfos = New List(Of FormDataAboutMessageEfrsb.FormDataAboutMessageEfrsbSetting.AdditionDataInfo)
            }
            AFormDataAboutMessageEfrsbSetting.AdditionDataInfos.Add(New FormDataAboutMessageEfrsb.FormDataAboutMessageEfrsbSetting.AdditionDataInfo() With {
                .DisplayName = "Кредитор:",
                .DisplayValue = creditorStatement.CreditorName
            })
            AFormDataAboutMessageEfrsbSetting.AdditionDataInfos.Add(New FormDataAboutMessageEfrsb.FormDataAboutMessageEfrsbSetting.AdditionDataInfo() With {
                .DisplayName = "Общая сумма требований:",
                .DisplayValue = String.Format("{0} руб.", OBVEVO.Common.StringUtils.FormatCurrency(creditorStatement.ClaimSum))
            })

            Return AFormDataAboutMessageEfrsbSetting
        End Function

        Private Function CreateDataAboutMessageEfrsbBy(creditorStatement As CreditorStatementInfo, row As GARTARO.EFRSB.DB.Datasets.EfrsbDemandDS.EfrsbDemandRow) As GARTARO.AutomationEFRSB.Models.DataAboutMessageEfrsbModel
            Dim dataAboutMessage = New GARTARO.AutomationEFRSB.Models.DataAboutMessageEfrsbModel()
            Dim manProcDs = OBVEVO.Data.BO.ManagerProcedureBO.GetByManProcId(creditorStatement.ManProcId)
            ' Stops with an exception when the procedure id has no row, because the debtor id and
            ' procedure name are taken from that row.
            If manProcDs.ManagerProcedure.Count = 0 Then
                Throw New InvalidOperationException(String.Format("Заданной процедуры ({0}) нет в базе данных.", creditorStatement.ManProcId))
            End If
            Dim manProcRow = manProcDs.ManagerProcedure(0)
            dataAboutMessage.DebtorId = manProcRow.deptor_id
            dataAboutMessage.ManProcId = creditorStatement.ManProcId
            dataAboutMessage.ProcedureName = GARTARO.AutomationEFRSB.Controllers.DataAboutMessageEfrsbController.GetProcedureName(manProcRow)
            dataAboutMessage.MessageType = Interop.Elrolor.Model.MessageType.ReceivingCreditorDemand2
            dataAboutMessage.ArbitralDecreeType = Interop.Elrolor.Model.ArbitralDecreeType.None
            dataAboutMessage.EventName = GARTARO.AutomationEFRSB.Controllers.DataAboutMessageEfrsbController.GetEventName(dataAboutMessage.MessageType, Interop.Elrolor.Model.ArbitralDecreeType.None)
            dataAboutMessage.MessageTypeName = GARTARO.AutomationEFRSB.Controllers.DataAboutMessageEfrsbController.GetMessageTypeName(Interop.Elrolor.Model.MessageType.ReceivingCreditorDemand2, Interop.Elrolor.Model.ArbitralDecreeType.None)

            ' A date already stored on the demand row wins; otherwise the statement's receipt date
            ' becomes the need-occurrence date.
            If Not row.Isdate_need_occurrenceNull Then
                dataAboutMessage.NeedOccurrenceDate = row.date_need_occurrence
            Else
                dataAboutMessage.NeedOccurrenceDate = creditorStatement.ReceiptDate
            End If

            ' Without a stored estimate, the work calendar gives the last working date for a
            ' period of 5 counted from NeedOccurrenceDate. This reads NeedOccurrenceDate.Value, so
            ' that date must be set by this point.
            If Not row.Isdate_estimatedNull Then
                dataAboutMessage.EstimatedDate = row.date_estimated
            Else
                Dim workCalendarManager As New OBVEVO.SharpUtils.Actions.WorkCalendarManager(OBVEVO.Common.Settings.Instance.AConnectedFMRoot)
                dataAboutMessage.EstimatedDate = workCalendarManager.GetLastWorkDateForPeriod(dataAboutMessage.NeedOccurrenceDate.Value, 5)
            End If
            ' Built only after both dates are settled, because the tooltip text depends on them
            ' and on the creditor name.
            dataAboutMessage.EventToolTipText = GARTARO.AutomationEFRSB.Controllers.DataAboutMessageEfrsbController.GetCreditorClaimEventToolTipText(dataAboutMessage.NeedOccurrenceDate, dataAboutMessage.EstimatedDate, creditorStatement.CreditorName)

            ' An empty message number is treated like a null one, so the model keeps its default
            ' instead of an empty string.
            If (Not row.Ismessage_numberNull AndAlso Not String.IsNullOrEmpty(row.message_number)) Then
                dataAboutMessage.MessageNumber = row.message_number
            End If
            If Not row.Ismessage_dateNull Then
                dataAboutMessage.MessageDate = row.message_date
            End If
            ' The "N" format writes the Guid as 32 digits without hyphens, the same shape
            ' ProcedureTabBridge produces by removing "-".
            If Not row.Ismessage_efrsb_identityNull Then
                dataAboutMessage.MessageGuidText = row.message_efrsb_identity.ToString("N")
            End If

            ' Ties the model to this statement so a later save can be matched to the same item.
            dataAboutMessage.ItemId = creditorStatement.Id

            Return dataAboutMessage
        End Function

        ''' <summary>
        ''' Looks up by procedure, statement id and message type. When nothing matches, it adds a
        ''' row with a fresh id, which stays in Added state. A row loaded from the database is not
        ''' in Added state. If several rows match, only row 0 is used by the callers.
        ''' </summary>
        Private Function SelectEfrsbDemandDSBy(manProcId As Guid, statementId As Guid, dataConnection As IDbConnection) As GARTARO.EFRSB.DB.Datasets.EfrsbDemandDS
            Dim efrsbDemandDS = GARTARO.AutomationEFRSB.Controllers.EfrsbDemandController.SelectRowByManProcIdItemIdAndMessageTypeFromDB(manProcId, statementId, CShort(Interop.Elrolor.Model.MessageType.ReceivingCreditorDemand2), dataConnection, Nothing, Nothing)
            Dim isNewRow As Boolean = efrsbDemandDS.EfrsbDemand.Count = 0
            Dim row = If(isNewRow, efrsbDemandDS.EfrsbDemand.NewEfrsbDemandRow(), efrsbDemandDS.EfrsbDemand(0))
            If isNewRow Then
                row.id = Guid.NewGuid()
                efrsbDemandDS.EfrsbDemand.AddEfrsbDemandRow(row)
            End If
            Return efrsbDemandDS
        End Function

        Private Sub SaveEfrsbDemandToDB(model As GARTARO.AutomationEFRSB.Models.DataAboutMessageEfrsbModel, efrsbDemandDS As GARTARO.EFRSB.DB.Datasets.EfrsbDemandDS, creditorStatement As CreditorStatementInfo, dataConnection As IDbConnection)
            ' Guards the row 0 access below when a caller passes a dataset that did not come from
            ' SelectEfrsbDemandDSBy.
            If efrsbDemandDS.EfrsbDemand.Count = 0 Then
                Throw New ArgumentException("Датасет с данными о данных сообщения ЕФРСБ не заполнен.")
            End If
            Dim row = efrsbDemandDS.EfrsbDemand(0)
            GARTARO.AutomationEFRSB.Controllers.DataAboutMessageEfrsbController.SetDataInRowFromDataEfrsbModel(row, model)
            ' These links are set after the model copy, so they overwrite anything the copy wrote.
            ' The row is therefore always tied to this procedure and statement with item type
            ' ACAPStatement.
            row.manager_procedure_id = creditorStatement.ManProcId
            row.item_id = creditorStatement.Id
            row.item_type = CShort(GARTARO.EFRSB.DB.Models.ItemType.ACAPStatement)
            Dim efrsbDemandDAO As New GARTARO.EFRSB.DB.DAO.EfrsbDemandDAO(dataConnection)
            ' Row state picks the command. The first save for a statement has a row created in
            ' SelectEfrsbDemandDSBy, which is still Added, so it is inserted. A later save finds
            ' the stored row, which is not Added, and updates it.
            If row.RowState = DataRowState.Added Then
                efrsbDemandDAO.DoInsertCommand(efrsbDemandDS, Nothing)
            Else
                efrsbDemandDAO.DoUpdateCommand(efrsbDemandDS, Nothing)
            End If
        End Sub

        ''' <summary>
        ''' The owner argument is not passed on; the alert is raised with Nothing as its third
        ''' argument.
        ''' </summary>
        Public Sub ShowError(header As String, ex As Exception, Optional owner As System.Windows.Forms.IWin32Window = Nothing) Implements IStatementPropsBridge.ShowError
            OBVEVO.Common.Alert.Error(header, ex, Nothing)
        End Sub

#End Region
#End Region
    End Class

End Namespace
