' A browser-hosted form for a procedure's court documents, whose HTML page calls the public
' methods to list, create, update, delete, open and locate documents. Most methods return JSON
' built with JavaScriptSerializer: either a success object or a result/error pair carrying the
' exception message. The current procedure id and row are set in the constructor and can be
' switched by GetProcedureInfo. The procedure storage folder is cached lazily and reset whenever
' the procedure changes. Files copied into storage are saved under a relative "Определения суда"
' path, and GetAbstractCourtDocPath or OpenCourtDocPdfByPath turn such paths back into absolute
' ones.
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Web.Script.Serialization

Imports OBVEVO.WebForms.Helpers
Imports OBVEVO.WebForms
Imports OBVEVO.WebForms.Interfaces.BrowsersExternal.CourtDocuments
Imports GARTARO.Domain
Namespace CreditorClaims
	<ComVisible(True)>
	Partial Public Class CourtDocumentsForm
		Inherits WebBrowserFormBase
		Implements IExternalCourtDocuments

		Private Shared ReadOnly LOGGER As log4net.ILog = log4net.LogManager.GetLogger(GetType(CourtDocumentsForm))

		Private _manProcId As Guid
		Private ReadOnly _linkedId As Guid
		Private _manProcRow As OBVEVO.Data.ManagerProcedureDS.ManagerProcedureRow
		''' <summary>
		''' Lazily filled from the file storage and cleared when GetProcedureInfo switches
		''' procedure, so relative paths always resolve against the current procedure's folder.
		''' </summary>
		Private _procedureFolder As String = Nothing

		Public Sub New(ByVal manProcId As Guid, ByVal linkedId As Guid)
			MyBase.New()
			InitializeComponent()
			Me._linkedId = linkedId
			_manProcId = manProcId
			' Takes the first row of the lookup result, so construction fails if the procedure id
			' has no row.
			_manProcRow = OBVEVO.Data.BO.ManagerProcedureBO.GetByManProcId(_manProcId).ManagerProcedure(0)
			AddHandler MyBase.Load, AddressOf OnFormLoad
			OBVEVO.Analytics.GoogleAnalytics.Instance().SendScreen(Text)
		End Sub

		Public Sub OnFormLoad(ByVal sender As [Object], ByVal e As EventArgs)
			WebBrowser.Navigate(PathHelper.CourtDocsHtmlPath)
			SetContextMenuItemForInputElement()
			' Enforces a minimum size of 830 by 330 after the page is requested.
			If Width < 830 Then Width = 830
			If Height < 330 Then Height = 330
			SendScreenToGoogleAnalitycs(Text)

		End Sub

		Public Overrides Function GetFormName() As String

			Return "courtDocs"
		End Function

		Public Overrides Sub CloseForm()
			Close()
		End Sub

		Public Function GetProcedureInfo(ByVal manProcId$) As String Implements IExternalCourtDocuments.GetProcedureInfo
			' An empty or null id keeps the current procedure; a non-empty id must be a valid
			' Guid, or the constructor throws outside any handler.
			If Not String.IsNullOrEmpty(manProcId) Then
				_manProcId = New Guid(manProcId)
				' Clears the cached folder so later path resolution uses the new procedure's
				' storage.
				_procedureFolder = Nothing
				_manProcRow = OBVEVO.Data.BO.ManagerProcedureBO.GetByManProcId(_manProcId).ManagerProcedure(0)
			End If
			' The contact name comes from the first contact row for the procedure's contact_id.
			Dim manProcInfo = New With {.manProcId = _manProcId, .verdictDefId = _manProcRow.verdict_def_id, .contactName = OBVEVO.Data.BO.ContactBO.GetById(_manProcRow.contact_id, Nothing).Contact(0).ContactFullName}

			Dim listAsJson$

			Dim jsSerializer = New JavaScriptSerializer()

			listAsJson = jsSerializer.Serialize(manProcInfo)

			Return listAsJson

		End Function

		Public Function GetCourtDocList() As String Implements IExternalCourtDocuments.GetCourtDocList
			Dim courtDocs As List(Of CourtDocInfo) = OBVEVO.Data.CourtDocumentsBO.GetCourtDocList(_manProcId, False)

			For Each doc As CourtDocInfo In courtDocs
				' JavaScriptSerializer converts non-UTC dates to universal time before writing
				' them, so marking the stored wall-clock value as Utc keeps it unshifted; a 10:00
				' publish time stays 10:00 in the JSON.
				Dim changedate As Date = doc.PublishDate
				changedate = ToDateTimeKind(changedate)
				doc.PublishDate = changedate
			Next

			Dim jsSerializer = New JavaScriptSerializer()
			Return jsSerializer.Serialize(courtDocs)
		End Function

		Public Function GetCourtCreditorClaims() As String
			Dim courtCredClaims As List(Of CourtCreditorClaim) = OBVEVO.Data.BO.CaseBookCreditorClaimBO.GetClaimsByManProcId(_manProcId)

			Dim jsSerializer = New JavaScriptSerializer()
			Return jsSerializer.Serialize(courtCredClaims)
		End Function

		Public Function GetCourtDocById(ByVal docId As String) As String Implements IExternalCourtDocuments.GetCourtDocById
			Dim courtDoc As CourtDocInfo = OBVEVO.Data.CourtDocumentsBO.GetCourtDocumentsInfoById(New Guid(docId))
			Dim serializer As New JavaScriptSerializer()
			Return serializer.Serialize(courtDoc)
		End Function

		''' <summary>
		''' The copy step runs only when copyToStorage is set; on any failure the JSON carries
		''' result false, the message and whatever FilePath the document had by then.
		''' </summary>
		Public Function CreateCourtDoc(ByVal courtDocJson$, ByVal copyToStorage As Boolean) As String Implements IExternalCourtDocuments.CreateCourtDoc
			Dim serializer As New JavaScriptSerializer()
			Dim courtDoc As New CourtDocInfo
			Dim error_msg As String = String.Empty
			Dim json As String
			Try
				' If deserialization throws, courtDoc remains the fresh instance created above,
				' and its FilePath is what the error JSON reports.
				courtDoc = serializer.Deserialize(Of CourtDocInfo)(courtDocJson)

				If copyToStorage Then
					If _procedureFolder Is Nothing Then
						_procedureFolder = OBVEVO.Data.BO.FileStorageBO.GetProcedureFolderPath(_manProcId)
					End If

					' For example, C:\scan\a.pdf is copied to <procedure folder>\Определения
					' суда\a.pdf.
					Dim newFileName As String = Path.Combine(Path.Combine(_procedureFolder, "Определения суда"), Path.GetFileName(courtDoc.FilePath))
					Dim newDirectoryPath As String = Path.GetDirectoryName(newFileName)
					If Not Directory.Exists(newDirectoryPath) Then Directory.CreateDirectory(newDirectoryPath)
					' File.Copy does not overwrite, so an existing file of the same name raises an
					' exception that ends as an error result before anything is created.
					File.Copy(courtDoc.FilePath, newFileName)

					' меняем абсолютный путь на относительный чтобы его можно было перенести вместе с БД
					courtDoc.FilePath = Path.Combine("Определения суда", Path.GetFileName(newFileName))
				End If
				' The record is created with the possibly rewritten path, and the id it returns is
				' echoed back to the page.
				courtDoc.ID = OBVEVO.Data.CourtDocumentsBO.Create(courtDoc)
			Catch ex As Exception
				error_msg = ex.Message
			End Try

			If String.IsNullOrEmpty(error_msg) Then
				json = serializer.Serialize(New With {.id = courtDoc.ID, .result = True, .filePath = courtDoc.FilePath})
			Else
				json = serializer.Serialize(New With {.result = False, .[error] = error_msg, .filePath = courtDoc.FilePath})
			End If
			Return json
		End Function

		Private Function GetAbstractCourtDocPath(ByVal courtDoc As CourtDocInfo) As String

			If _procedureFolder Is Nothing Then
				_procedureFolder = OBVEVO.Data.BO.FileStorageBO.GetProcedureFolderPath(_manProcId)
			End If

			Dim result As String

			' Storage documents hold a path relative to the procedure folder; others hold the path
			' as given. Path.Combine returns the second argument unchanged when it is already
			' rooted.
			If courtDoc.InFileStorage Then
				result = Path.Combine(_procedureFolder, courtDoc.FilePath)
			Else
				result = courtDoc.FilePath
			End If

			Return result

		End Function

		Public Function UpdateCourtDoc(ByVal courtDocJson$) As String Implements IExternalCourtDocuments.UpdateCourtDoc
			Dim json As String
			Dim serializer As New JavaScriptSerializer()
			Dim error_msg As String = String.Empty
			Dim courtDoc As New CourtDocInfo
			Try
				courtDoc = serializer.Deserialize(Of CourtDocInfo)(courtDocJson)
				OBVEVO.Data.CourtDocumentsBO.UpdateCourtDocById(courtDoc)
			Catch ex As Exception
				error_msg = ex.Message
			End Try
			If String.IsNullOrEmpty(error_msg) Then
				json = serializer.Serialize(New With {.id = courtDoc.ID, .result = True})
			Else
				' Failures use the shared result/error holder instead of the anonymous success
				' shape.
				json = serializer.Serialize(New App.Messaging.ResultOrError(Of Boolean, String)(False, error_msg))
			End If
			Return json
		End Function

		Public Function DeleteCourtDoc(ByVal courtDocJson$) As String Implements IExternalCourtDocuments.DeleteCourtDoc
			Dim json As String
			Dim serializer As New JavaScriptSerializer()
			Dim error_msg As String = String.Empty

			Dim courtDoc As New Object()
			Try
				' Deserializing to Object turns a JSON object into a string-keyed dictionary,
				' which the late-bound courtDoc("id") lookups rely on; a missing key throws and
				' becomes an error result.
				courtDoc = serializer.Deserialize(Of Object)(courtDocJson)
				OBVEVO.Data.CourtDocumentsBO.DeleteById(New Guid(courtDoc("id").ToString))
			Catch ex As Exception
				error_msg = ex.Message
			End Try
			If String.IsNullOrEmpty(error_msg) Then
				' Reached only on success, when the dictionary is known to hold "id".
				json = serializer.Serialize(New With {.id = courtDoc("id"), .result = True})
			Else
				json = serializer.Serialize(New App.Messaging.ResultOrError(Of Boolean, String)(False, error_msg))
			End If
			Return json
		End Function

		Public Function ShowCourtDocInFolder(ByVal docId As String) As String Implements IExternalCourtDocuments.ShowCourtDocInFolder

			Dim json As String
			Dim serializer As New JavaScriptSerializer()
			Dim error_msg As String = String.Empty
			Try
				Dim courtDoc As CourtDocInfo = OBVEVO.Data.CourtDocumentsBO.GetCourtDocumentsInfoById(New Guid(docId))
				Dim absoluteCourtDocPath As String = GetAbstractCourtDocPath(courtDoc)
				' An empty resolved path or a missing file yields the short error code "nofile"
				' rather than an exception message.
				If Not String.IsNullOrEmpty(absoluteCourtDocPath) AndAlso File.Exists(absoluteCourtDocPath) Then
					' Quoting the path keeps spaces intact in the explorer /select argument, which
					' opens the folder with the file highlighted.
					Process.Start("explorer", "/select, """ & absoluteCourtDocPath & """")
				Else
					error_msg = "nofile"
				End If
			Catch ex As Exception
				error_msg = ex.Message
			End Try
			If String.IsNullOrEmpty(error_msg) Then
				json = serializer.Serialize(New App.Interop.ResultHolder(Of Boolean)(True))
			Else
				json = serializer.Serialize(New App.Messaging.ResultOrError(Of Boolean, String)(False, error_msg))
			End If
			Return json
		End Function

		''' <summary>
		''' Nothing is returned to the page: a missing file shows a warning dialog, and exceptions
		''' are only logged.
		''' </summary>
		Public Sub OpenCourtDocPdfByPath(ByVal filePath$) Implements IExternalCourtDocuments.OpenCourtDocPdfByPath
			Try
				Dim absoluteCourtDocPath As String = Nothing

				'проверяем является ли путь абсолютным или относительным
				If OBVEVO.Data.CourtDocumentsBO.IsPathRooted(filePath) Then
					' A rooted path is used as is; a relative one is taken as inside the procedure
					' storage folder, as CreateCourtDoc stores it.
					absoluteCourtDocPath = filePath
				Else

					'если путь относительный, то нужно сделать из него абсолютный. Для этого смотрим на папку файлового хранилища

					If _procedureFolder Is Nothing Then
						_procedureFolder = OBVEVO.Data.BO.FileStorageBO.GetProcedureFolderPath(_manProcId)
					End If
					absoluteCourtDocPath = Path.Combine(_procedureFolder, filePath)
				End If

				If File.Exists(absoluteCourtDocPath) Then
					Process.Start(absoluteCourtDocPath)
				Else
					OBVEVO.Common.Alert.Warning(Me, $"Файл по пути '{absoluteCourtDocPath}' не найден, поэтому он не будет открыт.")
				End If
			Catch ex As Exception
				LOGGER.ErrorFormat("Произошла ошибка при открытии документа PDF: {0}", ex.Message)
			End Try
		End Sub

		Public Function OpenCourtDocPDF(ByVal docId As String) As String Implements IExternalCourtDocuments.OpenCourtDocPDF
			Dim json As String
			Dim serializer As New JavaScriptSerializer()
			Dim error_msg As String = String.Empty
			Try
				Dim courtDoc As CourtDocInfo = OBVEVO.Data.CourtDocumentsBO.GetCourtDocumentsInfoById(New Guid(docId))
				Dim absoluteCourtDocPath As String = GetAbstractCourtDocPath(courtDoc)
				If Not String.IsNullOrEmpty(absoluteCourtDocPath) AndAlso File.Exists(absoluteCourtDocPath) Then
					' Process.Start opens the file with its associated application.
					Process.Start(absoluteCourtDocPath)
				Else
					' The missing-file case is reported to the user in a dialog; only exceptions
					' reach the error JSON.
					OBVEVO.Common.Alert.Warning(Me, String.Format("Файл по пути '{0}' не найден, поэтому он не будет открыт.", absoluteCourtDocPath))
				End If
			Catch ex As Exception
				error_msg = ex.Message
			End Try
			If String.IsNullOrEmpty(error_msg) Then
				json = serializer.Serialize(New App.Interop.ResultHolder(Of Boolean)(True))
			Else
				json = serializer.Serialize(New App.Messaging.ResultOrError(Of Boolean, String)(False, error_msg))
			End If
			Return json
		End Function

		Public Function GetHtmlFileFromPDF(ByVal docId$) As String Implements IExternalCourtDocuments.GetHtmlFileFromPDF
			Dim json As String
			Dim serializer As New JavaScriptSerializer()
			Dim html As String = Nothing
			' This lookup is outside the Try, so an invalid docId throws to the caller instead of
			' returning error JSON.
			Dim courtDoc As CourtDocInfo = OBVEVO.Data.CourtDocumentsBO.GetCourtDocumentsInfoById(New Guid(docId))
			Try
				Dim absoluteCourtDocPath As String = GetAbstractCourtDocPath(courtDoc)
				If File.Exists(absoluteCourtDocPath) Then
					html = OBVEVO.PDF.Utils.Converter.ConverterPdf.OpenHtmlFile(absoluteCourtDocPath)
				End If

				' An empty conversion result is reported the same way as a missing file.
				If Not String.IsNullOrEmpty(html) Then
					' On success the page also gets the document's stored path, name and type
					' along with the HTML.
					json = serializer.Serialize(New With {.result = True, .filePath = courtDoc.FilePath, .html = html, .name = courtDoc.Name, .type = courtDoc.Type})
				Else
					json = serializer.Serialize(New App.Messaging.ResultOrError(Of Boolean, String)(False, String.Format("Файл '{0}' не найден.", absoluteCourtDocPath)))
				End If


			Catch ex As Exception
				json = serializer.Serialize(New App.Messaging.ResultOrError(Of Boolean, String)(False, ex.Message))
			End Try
			Return json
		End Function

		Public Function SelectDocument() As String Implements IExternalCourtDocuments.SelectDocument
			Dim serializer As New JavaScriptSerializer()

			' Stays empty when the dialog is cancelled, so the page receives an empty string in
			' the result holder.
			Dim result As String = String.Empty
			Dim selectDocumentDialog = New OpenFileDialog()
			selectDocumentDialog.RestoreDirectory = True
			selectDocumentDialog.Filter =
				"Pdf files (*.pdf)|*.pdf|Image Files(*.BMP;*.JPG;*.GIF)|*.BMP;*.JPG;*.GIF|Word Documents|*.doc;*.docx|Excel Worksheets|*.xls|All Files (*.*)|*.*"
			selectDocumentDialog.Multiselect = False
			selectDocumentDialog.InitialDirectory = OBVEVO.Common.Settings.Instance.AConnectedFMRoot
			If selectDocumentDialog.ShowDialog() = DialogResult.OK Then
				result = selectDocumentDialog.FileName
			End If

			Dim resultJson = serializer.Serialize(New App.Interop.ResultHolder(Of String)(result))

			Return resultJson
		End Function

		Public Function CaseOpenSite() As String Implements IExternalCourtDocuments.CaseOpenSite
			Dim json As String
			Dim serializer As New JavaScriptSerializer()
			Dim error_msg As String = String.Empty
			Try
				' Uses the verdict_def_id of the currently loaded procedure row.
				OBVEVO.Interop.Arbitr.OpenPageOfActOnArbitr(_manProcRow.verdict_def_id)
			Catch ex As Exception
				error_msg = ex.Message
			End Try
			If String.IsNullOrEmpty(error_msg) Then
				json = serializer.Serialize(New App.Interop.ResultHolder(Of Boolean)(True))
			Else
				json = serializer.Serialize(New App.Messaging.ResultOrError(Of Boolean, String)(False, error_msg))
			End If
			Return json
		End Function

		Public Function CheckDocumentExist(ByVal filePath$, ByVal inFileStorage As Boolean) As String Implements IExternalCourtDocuments.CheckDocumentExist

			Dim serializer As New JavaScriptSerializer()

			Dim normalizedPath As String = Nothing

			If inFileStorage Then

				If _procedureFolder Is Nothing Then
					_procedureFolder = OBVEVO.Data.BO.FileStorageBO.GetFolderByManProcId(_manProcId, Nothing)
				End If
				normalizedPath = Path.Combine("Определения суда", Path.GetFileName(filePath))
			Else
				normalizedPath = filePath
			End If

			' Reuses the JSON list from GetCourtDocList and parses it back into objects.
			Dim courtDocs As List(Of CourtDocInfo) = serializer.Deserialize(Of List(Of CourtDocInfo))(GetCourtDocList())

			For Each courtDoc As CourtDocInfo In courtDocs
				' String.Equals is ordinal and case-sensitive, so paths differing only in letter
				' case are treated as different documents.
				If (courtDoc.FilePath.Equals(normalizedPath)) Then Return serializer.Serialize(True)
			Next

			Return serializer.Serialize(False)
		End Function

		Private Function GetProcedureFileStorageFolder() As String
			Return Path.Combine(OBVEVO.Data.BO.FileStorageBO.GetProcedureFolderPath(_manProcRow.manager_id, _manProcRow.deptor_id, _manProcRow.procedure_id, Nothing),
			 "Определения суда")
		End Function

		Private Function ToDateTimeKind(ByVal aValue As Date,
			 Optional ByVal aKind As DateTimeKind = DateTimeKind.Utc) As DateTime
			' Rebuilds the value from its year-to-second fields with Kind set to Utc, so
			' sub-second parts are not carried over.
			Return New DateTime(aValue.Year, aValue.Month, aValue.Day, aValue.Hour, aValue.Minute, aValue.Second,
				 DateTimeKind.Utc)
		End Function

		Public Function GetProcedureList() As String Implements IExternalCourtDocuments.GetProcedureList
			Dim listProcedure As OBVEVO.Data.ManagerProcedureDS = Nothing
			' Lists the current manager's procedures, including closed ones only when the setting
			' allows.
			listProcedure = OBVEVO.Data.BO.ManagerProcedureBO.GetByManagerId(WorkspaceState.CurrentManagerId, OBVEVO.Common.Settings.Instance.AManagerProcedureShowClosed, Nothing)

			Dim procedureJson = New List(Of ManagerProcedureItem)

			If listProcedure.ManagerProcedure.Count > 0 Then
				procedureJson.AddRange(From row As OBVEVO.Data.ManagerProcedureDS.ManagerProcedureRow In
					  listProcedure.ManagerProcedure.Rows Select New ManagerProcedureItem(row))
			End If

			Dim listAsJson As String

			Dim jsSerializer = New JavaScriptSerializer()
			' Raises the serializer's default length limit so a long procedure list does not fail
			' to serialize.
			jsSerializer.MaxJsonLength = Integer.MaxValue

			' Each item is projected to an anonymous object, so the JSON keys are the camel-case
			' names without underscores.
			listAsJson = jsSerializer.Serialize(procedureJson.Select(Function(x) x.ToResult()).ToArray())

			Return listAsJson
		End Function

		''' <summary>
		''' Holds a procedure row's values as strings and flags, so rows are read only once, when
		''' the items are built.
		''' </summary>
		Private Class ManagerProcedureItem
			Public _manprocId$
			Public _debtorName$
			Public _procedureName$
			Public _verdictDefId$
			Public _closed As Boolean
			Public Function ToResult() As [Object]
				Return New With {.manprocId = _manprocId, .debtorName = _debtorName, .procedureName = _procedureName, .verdictDefId = _verdictDefId, .closed = _closed}
			End Function
			Public Sub New(ByVal row As OBVEVO.Data.ManagerProcedureDS.ManagerProcedureRow)
				_manprocId = row.manproc_id.ToString()
				_debtorName = row.d_name
				_procedureName = row.p_name
				_verdictDefId = row.verdict_def_id
				_closed = row.closed
			End Sub
		End Class

	End Class


End Namespace
