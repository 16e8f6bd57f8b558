' Builds a request packet for a manager's procedure and, once the packet's PDF documents are
' saved, appends the court act that approved the manager and the manager's passport scan to each
' of them. The constructor reads the procedure row once and keeps the passport path and procedure
' type in fields. OnDocumentsSaved, the base generator's hook, then runs the court step and the
' passport step over the same list of saved files. Each attachment goes through
' AddFileToPacketRequest, which turns images into a PDF and merges the PDF onto the document
' through temporary files, keeping a backup so the original can be restored.
Imports System.IO

Imports GARTARO.Domain
Imports GARTARO.FileStore.Core.Controllers
Imports GARTARO.FileStore.Core.Interfaces
Imports GARTARO.PacketRequest.Core

Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Domain.DocumentScans

Namespace CreditorClaims
	Public Class ManagerProcedureRequest
		Inherits RequestPackageGenerator

		Private Logger As log4net.ILog = log4net.LogManager.GetLogger(GetType(ManagerProcedureRequest))

		''' <summary>
		''' Both fields stay at their defaults (Nothing and the zero type) when the procedure has no
		''' row. The path is also Nothing when no passport scan is found on disk, and
		''' AddManagerPassportScan treats either case as nothing to attach.
		''' </summary>
		Private ReadOnly managerPassportPath As String, managerProcedureType As DBCommon.ManagerProcedureType

		Public Sub New(ownerWindow As IWin32Window, caseId As Guid, packetId As Guid, requestId As Guid, kind As PartyKind)
			MyBase.New(ownerWindow, caseId, packetId, requestId, kind, True)

			managerPassportPath = Nothing

			Dim dsManagerDocument As ManagerProcedureDS = BO.ManagerProcedureBO.GetByManProcId(ProcedureId)

			If dsManagerDocument.ManagerProcedure.Any Then
				Dim managerId As Guid = dsManagerDocument.ManagerProcedure(0).manager_id
				managerPassportPath = FindPassportFile(managerId)
				managerProcedureType = DBCommon.GetProcedureType(dsManagerDocument.ManagerProcedure(0).procedure_id, Nothing)
			End If
		End Sub

		Public Function FindPassportFile(managerId As Guid) As String
			Dim documentType = "паспорт"
			Dim controller = New ManagerDocScanController(New ManagerDocScanBridge(), managerId)
			Dim list As DocumentScanList = controller.LoadDocuments()
			' Only the first scan whose type equals the literal is taken, so with several passport
			' scans only that one is sent. If its file is gone from disk, the result is Nothing
			' rather than a broken path.
			Dim scan As DocumentScan = list.DocumentsList.FirstOrDefault(Function(s) s.Type = documentType)

			If scan IsNot Nothing AndAlso File.Exists(scan.FilePath) Then
				Return scan.FilePath
			End If

			Return Nothing
		End Function

		Protected Overrides Sub OnDocumentsSaved(AllFilesPKCSList As List(Of String), request As PacketDocumentRequest)

			' The court act is appended before the passport, so the court pages come first in each
			' file. When all documents are saved as one file, nothing is appended.
			If request.SaveAsOne = False Then
				AddCourtDocument(AllFilesPKCSList, request)
				AddManagerPassportScan(AllFilesPKCSList, request)
			End If

		End Sub

		Private Sub AddCourtDocument(AllFilesPKCSList As List(Of String), request As PacketDocumentRequest)

			If request.AddCourtDoc Then

				' The flag turns on only when the procedure row was read (start date set) but no
				' court file path was found. It is set only inside the loop, so an empty file list
				' never raises the alert, and the alert is shown once after the loop rather than
				' once per file.
				Dim courtDocLoadProblem As Boolean = False
				Dim courtDocFilePath As String = Nothing
				Dim procedureStartDate As Date = Date.MinValue

				Try
					Dim dsManagerDocument As ManagerProcedureDS = BO.ManagerProcedureBO.GetByManProcId(ProcedureId)

					If dsManagerDocument.ManagerProcedure.Any Then
						procedureStartDate = dsManagerDocument.ManagerProcedure(0).procedure_start
						Dim courtDoc As CourtDocInfo = CourtDocumentsBO.GetCourtDocByDateAndManProcId(procedureStartDate, ProcedureId)
						If courtDoc IsNot Nothing Then
							courtDocFilePath = CourtDocumentsBO.GetCourtDocFullPath(courtDoc)
						End If
					End If
				Catch ex As Exception
					Logger.Error("Произошла ошибка при загрузке судебного акта для старого ПГЗ по банкам.", ex)
				End Try

				For Each fileName As String In AllFilesPKCSList
					Try
						If Not String.IsNullOrEmpty(courtDocFilePath) Then
							AddFileToPacketRequest(fileName, courtDocFilePath, True)
						ElseIf Not courtDocLoadProblem AndAlso Not Date.Equals(procedureStartDate, Date.MinValue) Then
							courtDocLoadProblem = True
						End If
					Catch ex As Exception
						Logger.ErrorFormat("Произошла ошибка при добавлении судебного акта в запрос старого ПГЗ по банкам (файл: {0}). Ошибка: {1}", fileName, ex)
					End Try
				Next

				If courtDocLoadProblem Then AlertCourtDocNotFound(procedureStartDate)

			End If
		End Sub

		Private Sub AddManagerPassportScan(AllFilesPKCSList As List(Of String), request As PacketDocumentRequest)
			' The passport is attached only for procedure types 9, 10 and 11. The file's existence
			' is checked again at send time, since it may have been removed after the constructor
			' found it.
			Dim isApprovedByMu As Boolean = managerProcedureType = 9 OrElse managerProcedureType = 10 OrElse managerProcedureType = 11
			Dim gotPassportScan As Boolean = Not String.IsNullOrEmpty(managerPassportPath) AndAlso File.Exists(managerPassportPath)

			If Not request.SaveAsOne AndAlso request.AddManagerPassport Then

				If gotPassportScan Then
					If isApprovedByMu Then
						For Each fileName As String In AllFilesPKCSList
							Try
								AddFileToPacketRequest(fileName, managerPassportPath)
							Catch ex As Exception
								Logger.ErrorFormat("Произошла ошибка при добавлении скана паспорта АУ в запрос старого ПГЗ по банкам (файл: {0}). Ошибка: {1}", fileName, ex)
							End Try
						Next
					End If
				End If

			End If
		End Sub

		''' <summary>
		''' The route is picked by extension, compared in upper case so '.pdf' and '.Pdf' both
		''' match. Any other extension, for example '.tif' or '.bmp', returns False without logging,
		''' and the file is skipped.
		''' </summary>
		Private Function AddFileToPacketRequest(documentFilePath As String, fileToAddFilePath As String, Optional scaleDown As Boolean = False) As Boolean
			If Equals(Path.GetExtension(fileToAddFilePath).ToUpper(), ".PDF") Then
				Return AddPdfToPacketRequest(documentFilePath, fileToAddFilePath, scaleDown)
			Else
				Dim ext As String = Path.GetExtension(fileToAddFilePath).ToUpper()
				If {".JPG", ".JPEG", ".TIFF", ".PNG"}.Contains(ext) Then
					Return AddImageToPacketRequest(documentFilePath, fileToAddFilePath)
				Else
					Return False
				End If
			End If
		End Function

		Private Function AddImageToPacketRequest(documentFilePath As String, imageToAddFilePath As String, Optional scaleDown As Boolean = False) As Boolean
			' Нужно прикрепить изображение к документу запроса, а для этого сначала превращаем изображение в PDF,
			' а затем используем метод прикрепления PDFа к PDF

			' Путь до PDFа, который создаётся из изображения
			Dim pdfToAddFilePath As String = Path.Combine(Path.GetTempPath(), "tempImage.pdf")

			' The PDF made from the image has a fixed temp name, so it is overwritten on each call
			' and deleted in Finally whether or not the merge worked.
			Try
				PDFUtils.CreatePdfFromImages({imageToAddFilePath}, pdfToAddFilePath)

				Return AddPdfToPacketRequest(documentFilePath, pdfToAddFilePath, scaleDown)
			Catch ex As Exception
				Logger.Error("Произошла ошибка при добавлении изображения в PDF запроса.", ex)
				Return False
			Finally
				' Стираем файл, который содержит только что созданное изображение в формате pdf
				RemoveFile(pdfToAddFilePath)
			End Try
		End Function

		''' <summary>
		''' If scaleDown is True, the addition is first scaled into a temp copy. The document and
		''' the addition are merged into a temp file, the document is backed up under a unique name,
		''' and then the document is overwritten with the merged result. On error the backup is
		''' copied back. isOk is cleared only if that restore fails, which leaves the backup on disk
		''' with its path in the log.
		''' </summary>
		Private Function AddPdfToPacketRequest(documentFilePath As String, pdfToAddFilePath As String, Optional scaleDown As Boolean = False) As Boolean
			Dim mergedPdfPath As String = Nothing,
				backupFilePath As String = Nothing,
				tempPdfFilePath As String = Nothing,
				pdfToAddUsed As String = Nothing
			Dim isOk As Boolean = True

			Try
				mergedPdfPath = Path.Combine(Path.GetTempPath(), "doc_merged.pdf")

				If scaleDown Then
					tempPdfFilePath = Path.Combine(Path.GetTempPath(), "doc_scalled.pdf")

					If Not CreateScaledDownPdf(pdfToAddFilePath, tempPdfFilePath) Then Return False

					pdfToAddUsed = tempPdfFilePath
				Else
					pdfToAddUsed = pdfToAddFilePath
				End If

				PDFUtils.MergeFromPDFToPDF({documentFilePath,
								pdfToAddUsed}, mergedPdfPath)

				' A GUID in 'N' form keeps backups from separate calls apart, while the merged and
				' scaled files reuse fixed names.
				backupFilePath = Path.Combine(Path.GetTempPath(), "doc_backup_" & Guid.NewGuid().ToString("N") & ".pdf")
				File.Copy(documentFilePath, backupFilePath)

				File.Copy(mergedPdfPath, documentFilePath, True)

				Return True
			Catch ex As Exception
				Logger.Error("Произошла ошибка при замене документа запроса на документ с прикреплённым файлом PDF.", ex)

				Try
					File.Copy(backupFilePath, documentFilePath, True)
				Catch exInRecoverProcess As Exception
					Logger.Error(String.Format("Произошла ошибка при восстановлении документа запроса. Резервную копию документа можно найти по пути: '{0}'.", backupFilePath), exInRecoverProcess)
					isOk = False
				End Try

				Return False
			Finally
				If isOk Then
					RemoveFile(backupFilePath)
				End If

				RemoveFiles({mergedPdfPath, tempPdfFilePath})
			End Try
		End Function

		Private Function CreateScaledDownPdf(pdfToScaleFilePath As String, scaledPdfFilePath As String) As Boolean
			Try
				PDFUtils.ScaleDown4XPages(pdfToScaleFilePath, scaledPdfFilePath)
				Return True
			Catch ex As Exception
				Logger.Error("Произошла ошибка при размещении 4-х страниц документа на одном листе в документе PDF", ex)
				Return False
			End Try
		End Function

		''' <summary>
		''' This accepts Nothing, an empty list and Nothing entries, so the Finally above can pass
		''' tempPdfFilePath even when no scaled copy was made.
		''' </summary>
		Private Sub RemoveFiles(filesPaths As IEnumerable(Of String))

			If filesPaths IsNot Nothing Then
				If filesPaths.Any Then
					For Each filePath As String In filesPaths.Where(Function(s) Not String.IsNullOrEmpty(s))
						RemoveFile(filePath)
					Next
				End If
			End If

		End Sub

		''' <summary>
		''' Delete errors are logged and never thrown, so cleanup inside Finally blocks cannot
		''' replace the caller's result or exception.
		''' </summary>
		Private Sub RemoveFile(filePath As String)
			If Not String.IsNullOrEmpty(filePath) Then
				Try
					If IO.File.Exists(filePath) Then
						IO.File.Delete(filePath)
					End If
				Catch ex As Exception
					Logger.ErrorFormat("Ошибка при попытке удалить файл '{0}'. Причина: '{1}'.", filePath, ex)
				End Try
			End If
		End Sub

		Private Sub AlertCourtDocNotFound(procedureStartDate As Date)
			Alert.Warning(Owner, String.Format("Файл определения суда об утверждении управляющего на дату {0} не найден на диске.", procedureStartDate.ToShortDateString()))
		End Sub

	End Class
End Namespace
