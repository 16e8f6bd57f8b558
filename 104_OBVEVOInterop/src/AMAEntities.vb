' Defines a container that groups many typed DataSets and Guid-keyed row dictionaries, along with
' a separate class of Boolean switches. Every DataSet and dictionary property is created with the
' model, so callers can fill or read them without null checks. GetClone builds a second model by
' merging each DataSet into the new model's fresh instances, so the copy holds its own rows, while
' the identifiers and User are carried over as plain values. The settings class holds only flags
' and has no behaviour.
Imports OBVEVO.Data
Imports GARTARO.Domain

Namespace OBVEVO.Interop
''' <summary>
''' Groups three Guid identifiers, a User and the DataSets and row dictionaries for one procedure,
''' and can produce an independent copy of its DataSet contents.
''' </summary>
Public Class ImportProcedureModel
    ''' <summary>
    ''' The three Guid identifiers default to Guid.Empty until set, and GetClone copies them by
    ''' value.
    ''' </summary>
    Public Property ManProcId As Guid
    Public Property ManagerId As Guid
    Public Property DebtorId As Guid
    Public Property User As Global.GARTARO.Domain.User
    ''' <summary>
    ''' Each DataSet property starts as its own empty instance. A setter can replace it, and
    ''' GetClone then merges from whichever instance is current at that moment.
    ''' </summary>
    Public Property ManagerProcedureDS As ManagerProcedureDS = New ManagerProcedureDS
    Public Property ManagerProcedureTeamDS As ManagerProcedureTeamDS = New ManagerProcedureTeamDS
    ''' <summary>
    ''' Each ...Old dictionary maps a Guid to a row of the matching typed DataSet. Nothing in this
    ''' class fills or reads them, and GetClone does not copy any of them, so a clone starts with
    ''' every such dictionary empty.
    ''' </summary>
    Public Property ManagerProcedureTeamOld As Dictionary(Of Guid, ManagerProcedureTeamDS.ManagerProcedureTeamRow) = New Dictionary(Of Guid, ManagerProcedureTeamDS.ManagerProcedureTeamRow)
    Public Property DebtorDS As DeptorDS = New DeptorDS
    Public Property WorkerDS As WorkerDS = New WorkerDS
    Public Property DebtorAccountDS As DeptorAccountDS = New DeptorAccountDS
    Public Property DebtorAccountOld As Dictionary(Of Guid, DeptorAccountDS.DeptorAccountRow) = New Dictionary(Of Guid, DeptorAccountDS.DeptorAccountRow)
    Public Property ContactDS As ContactDS = New ContactDS
    Public Property ContactOld As Dictionary(Of Guid, ContactDS.ContactRow) = New Dictionary(Of Guid, ContactDS.ContactRow)
    Public Property CommitmentDS As CommitmentDS = New CommitmentDS
    Public Property CommitmentOld As Dictionary(Of Guid, CommitmentDS.CommitmentRow) = New Dictionary(Of Guid, CommitmentDS.CommitmentRow)
    Public Property SuggestionDS As SuggestionDS = New SuggestionDS
    Public Property SuggestionOld As Dictionary(Of Guid, SuggestionDS.SuggestionRow) = New Dictionary(Of Guid, SuggestionDS.SuggestionRow)
    Public Property AccountDS As AccountDS = New AccountDS
    Public Property AccountOld As Dictionary(Of Guid, AccountDS.AccountRow) = New Dictionary(Of Guid, AccountDS.AccountRow)
    Public Property AccountCategoryOld As Dictionary(Of Guid, AccountDS.AccountCategoryRow) = New Dictionary(Of Guid, AccountDS.AccountCategoryRow)
    Public Property CreditorRegistryDS As CreditorRegistryDS = New CreditorRegistryDS
    Public Property BuildingDS As BuildingDS = New BuildingDS
    Public Property BuildingOld As Dictionary(Of Guid, BuildingDS.BuildingRow) = New Dictionary(Of Guid, BuildingDS.BuildingRow)
    Public Property ItemGroupDS As ItemGroupDS = New ItemGroupDS
    Public Property ItemGroupOld As Dictionary(Of Guid, ItemGroupDS.ItemGroupRow) = New Dictionary(Of Guid, ItemGroupDS.ItemGroupRow)
    Public Property ItemListDS As ItemListDS = New ItemListDS
    Public Property DebtorsDebtDS As DeptorsDebtDS = New DeptorsDebtDS
    Public Property DebtorsDebtOld As Dictionary(Of Guid, DeptorsDebtDS.DeptorsDebtRow) = New Dictionary(Of Guid, DeptorsDebtDS.DeptorsDebtRow)
    Public Property FinanalizDS As FinanalizDS = New FinanalizDS
    Public Property FinanalizOld As Dictionary(Of Guid, FinanalizDS.FinanalizRow) = New Dictionary(Of Guid, FinanalizDS.FinanalizRow)
    Public Property FinanalizDataNbDS As FInanalizDataNbDS = New FInanalizDataNbDS
    Public Property MailInDS As MailDS = New MailDS
    Public Property MailInOld As Dictionary(Of Guid, MailDS.MailInRow) = New Dictionary(Of Guid, MailDS.MailInRow)
    Public Property MailOutDS As MailOutDS = New MailOutDS
    Public Property MailOutOld As Dictionary(Of Guid, MailOutDS.MailOutRow) = New Dictionary(Of Guid, MailOutDS.MailOutRow)
    Public Property MailRegistryDS As MailRegistryDS = New MailRegistryDS
    Public Property MailRegistryOld As Dictionary(Of Guid, MailRegistryDS.MailRegistryRow) = New Dictionary(Of Guid, MailRegistryDS.MailRegistryRow)
    Public Property MailOtherDS As MailOtherDS = New MailOtherDS
    Public Property ItemListCreditorClaimDS As ItemListCreditorClaimDS = New ItemListCreditorClaimDS
    Public Property EfrsbDemandDS As Global.GARTARO.EFRSB.DB.Datasets.EfrsbDemandDS = New Global.GARTARO.EFRSB.DB.Datasets.EfrsbDemandDS
    ''' <summary>
    ''' DeclensionDictionary is the only dictionary that GetClone carries over, copying it entry by
    ''' entry.
    ''' </summary>
    Public Property DeclensionDictionary As Dictionary(Of Guid, Global.OBVEVO.Domain.Declension.DeclensionFIOInfo) = New Dictionary(Of Guid, Global.OBVEVO.Domain.Declension.DeclensionFIOInfo)
    Public Property DebtorFamilyDS As Global.GARTARO.Debtor.Main.DebtorFamily.DataSets.DebtorFamilyDS = New Global.GARTARO.Debtor.Main.DebtorFamily.DataSets.DebtorFamilyDS
    Public Property ACAPStatementDS As Global.GARTARO.CreditorRegistry.DataSets.ACAPStatementDS = New Global.GARTARO.CreditorRegistry.DataSets.ACAPStatementDS
    Public Property ACAPStatementOld As Dictionary(Of Guid, Global.GARTARO.CreditorRegistry.DataSets.ACAPStatementDS.acap_statementRow) = New Dictionary(Of Guid, Global.GARTARO.CreditorRegistry.DataSets.ACAPStatementDS.acap_statementRow)

    ''' <summary>
    ''' Returns a new model whose DataSets hold copies of this model's rows, so that changing rows
    ''' in one model does not affect the other.
    ''' </summary>
    Public Function GetClone() As ImportProcedureModel
        Dim c = New ImportProcedureModel
        c.ManProcId = Me.ManProcId
        c.ManagerId = Me.ManagerId
        c.DebtorId = Me.DebtorId
        ' User is assigned as-is rather than deep-copied, so both models hold the same User value.
        c.User = Me.User
        ' Merging into the clone's empty DataSet adds the source rows as new row objects in the
        ' target and keeps their RowState and row versions. Pending changes therefore stay visible
        ' in the copy.
        c.ManagerProcedureDS.Merge(Me.ManagerProcedureDS)
        c.ManagerProcedureTeamDS.Merge(Me.ManagerProcedureTeamDS)
        c.DebtorDS.Merge(Me.DebtorDS)
        c.WorkerDS.Merge(Me.WorkerDS)
        c.DebtorAccountDS.Merge(Me.DebtorAccountDS)
        c.ContactDS.Merge(Me.ContactDS)
        c.CommitmentDS.Merge(Me.CommitmentDS)
        c.SuggestionDS.Merge(Me.SuggestionDS)
        c.AccountDS.Merge(Me.AccountDS)
        c.CreditorRegistryDS.Merge(Me.CreditorRegistryDS)
        c.BuildingDS.Merge(Me.BuildingDS)
        c.ItemGroupDS.Merge(Me.ItemGroupDS)
        c.ItemListDS.Merge(Me.ItemListDS)
        c.DebtorsDebtDS.Merge(Me.DebtorsDebtDS)
        c.FinanalizDS.Merge(Me.FinanalizDS)
        c.FinanalizDataNbDS.Merge(Me.FinanalizDataNbDS)
        c.MailInDS.Merge(Me.MailInDS)
        c.MailOutDS.Merge(Me.MailOutDS)
        c.MailRegistryDS.Merge(Me.MailRegistryDS)
        c.MailOtherDS.Merge(Me.MailOtherDS)
        c.ItemListCreditorClaimDS.Merge(Me.ItemListCreditorClaimDS)
        c.EfrsbDemandDS.Merge(Me.EfrsbDemandDS)
        c.DebtorFamilyDS.Merge(Me.DebtorFamilyDS)
        c.ACAPStatementDS.Merge(Me.ACAPStatementDS)
        ' Add cannot meet a duplicate key here, because the clone's dictionary starts empty and
        ' the source keys are already unique. Values are added as they are, not copied.
        For Each de In Me.DeclensionDictionary
            c.DeclensionDictionary.Add(de.Key, de.Value)
        Next
        Return c
    End Function

End Class

''' <summary>
''' Holds independent import switches. Each one is False unless a caller sets it, and nothing in
''' this class checks or combines them.
''' </summary>
Public Class ImportProcedureSetting
    Public Property ImportContactProperties As Boolean
    Public Property ImportNotes As Boolean
    Public Property ImportCurrentCreditorRegistry As Boolean
    Public Property ImportCreditorRegistry As Boolean
    Public Property ImportFinanaliz As Boolean
    Public Property ImportMassa As Boolean
    Public Property ImportAccountTransaction As Boolean
    Public Property ImportMail As Boolean
End Class

End Namespace
