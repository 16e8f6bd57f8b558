' Supplies the action-documents grid with its data: rows for the current manager, procedure and
' debtor are loaded once and cached until cleared, with each row keyed by document id. A small
' logger class forwards a document action, with the current user and process, to the action log.
Imports OBVEVO.UIBase
Imports OBVEVO.Data
Imports OBVEVO.Domain.Logs

Namespace CreditorClaims
    Public Class ActionDocumentViewState
        Inherits GridViewState

        ''' <summary>
        ''' Filled on the first DS_Documents read; Nothing means the data is not loaded yet.
        ''' </summary>
        Private m_DocumentDS As ViewDocumentsDS

        Public Sub New(ByVal view As IView)
            MyBase.New(view)
        End Sub

        Public ReadOnly Property CurrentRow2 As ViewDocumentsDS.ViewDocumentsRow
            Get
                ' DirectCast throws if the current row is not a ViewDocumentsDS row.
                Return DirectCast(AMAState.CurrentRow, ViewDocumentsDS.ViewDocumentsRow)
            End Get
        End Property

        Public Overrides ReadOnly Property DataSource As System.Data.DataTable
            Get
                Return DS_Documents.ViewDocuments
            End Get
        End Property

        Public ReadOnly Property DS_Documents As ViewDocumentsDS
            Get
                If m_DocumentDS Is Nothing Then
                    m_DocumentDS = BO.ViewDocumentsBO.GetByGroup(WorkspaceState.CurrentManagerId, AMAState.ProcedureID, AMAState.DebtorID)
                End If
                Return m_DocumentDS
            End Get
        End Property

        ''' <summary>
        ''' Dropping the cache makes the next DataSource read query the BO again with the manager,
        ''' procedure and debtor current at that time.
        ''' </summary>
        Public Overrides Sub ClearDataSource()
            m_DocumentDS = Nothing
        End Sub

        Public Overrides ReadOnly Property IndexColumnName() As String
            Get
                Return "dd_document_id"
            End Get
        End Property

        Public Overrides ReadOnly Property AMAFilterType() As OBVEVO.Data.BO.AMAFilterTypes
            Get
                Return BO.AMAFilterTypes.WorkPlan
            End Get
        End Property
    End Class

    Public Class ActionDocumentLogger
        Public Shared Sub LogDocumentAction(ByVal row As ActionDocumentDS.ActionDocumentRow, ByVal logActionType As ActionType)

            Dim employerId = WorkspaceState.CurrentUser.Id
            Dim manProcId = DirectCast(AMABaseController.Instance, MainController).AMAState.ManProcId

            ' A Nothing row logs nothing, although the user and process ids have already been
            ' read.
            If (row Is Nothing) Then
                Return
            End If

            GARTARO.Data.CS.ActionLog.Controllers.ActionLogController.TrySaveDocumentInfoInDB(manProcId, employerId, logActionType, row, Nothing)

        End Sub
    End Class
End Namespace
