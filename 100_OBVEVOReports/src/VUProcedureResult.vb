Imports OBVEVO.Common.CS.DataMap

''' <summary>
''' How the court ends the external management the plan (and the manager's fee) is made for: the
''' proceedings are stopped, or the debtor is declared bankrupt and competitive proceedings open.
''' The form offers the two descriptions, MasterDialogs reads the choice back by its description.
''' </summary>
Public Enum VUProcedureResult
    <CodeAndDescription("0", "Прекращение производства по делу о банкротстве")>
    ProcedureStopping = 0
    <CodeAndDescription("1", "Признание должника банкротом и открытие конкурсного производства")>
    DeclarationBankrupt = 1
End Enum
