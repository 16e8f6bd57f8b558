' Builds claim register documents for a bankruptcy case. PrintRegistryBuilding shows the
' parameters dialog and branches three ways. It produces the fund extract through
' PrintFundExtract, which is refused in the lite edition, or else the register or a creditor
' extract from a RegistryBuildingsContext. That document is written either to a path chosen
' through file storage or to the temp folder. PrintFundExtract hands an extract controller, plus
' conversion and opening callbacks, to HtmlToDocProgress.GenerateDoc.
Namespace CreditorClaims
    ''' <summary>
    ''' Prints the residential premises claims register, or a creditor's extract in the fund's
    ''' format, from the options chosen in the RegistryBuildingsParamsDialog.
    ''' </summary>
    Public Class RegistryBuildingPrinter
        Private Shared Logger As log4net.ILog = log4net.LogManager.GetLogger("RegistryBuildingMethods")

        ''' <summary> Печать Выписки из РТК по форме Фонда развития территорий </summary>
        ''' <param name="idCreditor">ID кредитора</param>
        ''' <param name="idBankruptcy">ID дела о банкротстве в БД АУ</param>
        ''' <param name="saveInFm">Признак сохранения документа в Файловом Хранилище (True- сохранение в ФХ, False- открытие во временной папке)</param>
        ''' <param name="parent">Окно диалога</param>
        Public Shared Sub PrintFundExtract(ByVal idCreditor As Guid, ByVal idBankruptcy As Guid, ByVal saveInFm As Boolean, Optional ByVal parent As IWin32Window = Nothing)

            Dim extractFund As New GARTARO.Data.CS.BuildingDeveloper.Document.ExtractFundController(idCreditor, idBankruptcy, saveInFm, ".doc")

            ' Missing monetary claim data only produces an informational message; the document is
            ' still generated.
            If extractFund.HasNotRecognizedMonetaryClaims Then
                OBVEVO.Common.Alert.Info(parent, "Данные о денежных требованиях не заполнены, укажите их вручную.")
            End If

            ' HtmlToWord and OpenWordDocument are passed as delegates, so GenerateDoc performs the
            ' conversion and the opening. saveInFm is forwarded, so GenerateDoc makes the choice
            ' between storage and temporary opening.
            GARTARO.Data.CS.Documents.HtmlToDocument.HtmlToDocProgress.GenerateDoc(extractFund,
                GARTARO.Data.CS.Documents.HtmlToDocument.HtmlDocPathHelper.ExtractFundBuilding,
                                          AddressOf OBVEVO.Reports.BO.ComBO.HtmlToWord,
                                          ".doc",
                "Выписка из РТК по форме Фонда развития территорий",
                                          0,
                saveInFm,
                True,
                AddressOf OBVEVO.Reports.BO.ComBO.OpenWordDocument)
        End Sub

        ''' <summary> Печать Реестра требований </summary>
        ''' <param name="idBankruptcy">ID дела о банкротстве в БД АУ</param>
        ''' <param name="idManager">ID управляющего</param>
        ''' <param name="idDebtor">ID должника</param>
        ''' <param name="parent">Окно диалога</param>
        Public Shared Sub PrintRegistryBuilding(ByVal idBankruptcy As Guid, ByVal idManager As Guid, ByVal idDebtor As Guid, ByVal idSroMember As Guid, Optional ByVal parent As IWin32Window = Nothing)

            Dim vForm As New RegistryBuildingsParamsDialog(idBankruptcy)

            If vForm.ShowDialog(parent) = Windows.Forms.DialogResult.OK Then

                ' The fund checkbox takes precedence. Register options such as date and old holder
                ' are read only in the other branch.
                If vForm.cbIsFund.Checked Then

                    If OBVEVO.Common.Common.g_IsLite Then

                        OBVEVO.Common.Alert.Warning(parent, "Печать Выписки из РТК для Фонда Развития Территорий для редакции LITE не доступна")

                    Else

                        PrintFundExtract(vForm.CreditorID, idBankruptcy, vForm.SaveInFM, parent)

                    End If

                Else

                    ' IsExtract and CreditorName, read below to choose the file name, come from
                    ' this context.
                    Dim vRegistryCtx As OBVEVO.Reports.RegistryBuildingsContext = New OBVEVO.Reports.RegistryBuildingsContext(idBankruptcy, vForm.RegistryDate, vForm.IsOldHolder, vForm.OldHolderName, vForm.CreditorID)

                    If vForm.SaveInFM Then

                        ' IIf evaluates both arguments before choosing, so the extract name is
                        ' computed in either case. CStr converts the Object result back to String.
                        Dim vFileName = CStr(IIf(vRegistryCtx.IsExtract, OBVEVO.Reports.Documents.GetBuildingRegistryExtractFileName(vRegistryCtx.CreditorName, True), "Реестр требований о передаче жилых помещений" & ".doc"))
                        ' The extension is stripped because SelectFileName receives it separately
                        ' as "doc". Replace removes every ".doc" in the name, not only the ending.
                        vFileName = OBVEVO.Common.Util.NormalizeFileName(vFileName).Replace(".doc", "")

                        Dim vPath As String = Nothing
                        ' GetRandomFileName adds a random suffix so repeated prints get distinct
                        ' names. SelectFileName fills vPath by reference, and when it returns
                        ' False nothing is generated.
                        If OBVEVO.FM.CommonFM.SelectFileName(idManager, idBankruptcy, idDebtor, idSroMember, vFileName & "_" & System.IO.Path.GetRandomFileName(), vPath, String.Empty, "doc") Then
                            Try
                                OBVEVO.Reports.Documents.TheInstance.GenerateRegistryBuilding(vRegistryCtx, vPath)
                            Catch ex As ApplicationException
                                Logger.Error(ex)
                                OBVEVO.Common.Alert.Warning(Nothing, ex.Message)
                            End Try
                        End If

                    Else

                        Dim vFileName = CStr(IIf(vRegistryCtx.IsExtract, OBVEVO.Reports.Documents.GetBuildingRegistryExtractFileName(vRegistryCtx.CreditorName, False), "Реестр требований о передаче жилых помещений"))
                        vFileName = OBVEVO.Common.Util.NormalizeFileName(vFileName)

                        ' Here the extension is appended after the random suffix, giving a name
                        ' like name_xxxxxxxx.xxx.doc in the temp folder.
                        Dim vPath As String = System.IO.Path.Combine(OBVEVO.Common.Settings.Instance.TempFolder, vFileName & "_" & System.IO.Path.GetRandomFileName() & ".doc")
                        Try
                            OBVEVO.Reports.Documents.TheInstance.GenerateRegistryBuilding(vRegistryCtx, vPath)
                        Catch ex As ApplicationException
                            Logger.Error(ex)
                            OBVEVO.Common.Alert.Warning(Nothing, ex.Message)
                        End Try

                    End If

                End If

            End If

        End Sub
    End Class

End Namespace
