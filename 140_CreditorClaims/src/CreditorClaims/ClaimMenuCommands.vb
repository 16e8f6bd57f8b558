Namespace CreditorClaims
    ''' <summary>
    ''' Holds the command names and the tab and button id tables for the registry menus. DeleteClaim
    ''' holds "DelClaim" and DeleteCreditor holds "DelCreditor", and callers receive the string
    ''' value, not the member name.
    ''' </summary>
    Public NotInheritable Class ClaimMenuCommands
        ''' <summary>
        ''' Название команды
        ''' </summary>
        Public Const PrintRegistry = "PrintRegistry"
        ''' <summary>
        ''' Название команды
        ''' </summary>
        Public Const NewClaim = "NewClaim"
        ''' <summary>
        ''' Название команды
        ''' </summary>
        Public Const MassRepaymentClaims = "MassRepaymentClaims"
        ''' <summary>
        ''' Название команды
        ''' </summary>
        Public Const ClaimProps = "ClaimProps"
        ''' <summary>
        ''' Название команды
        ''' </summary>
        Public Const DeleteClaim = "DelClaim"
        ''' <summary>
        ''' Название команды
        ''' </summary>
        Public Const CloneClaim = "CloneClaim"
        ''' <summary>
        ''' Название команды
        ''' </summary>
        Public Const MoveClaimToPawns = "MoveClaimToPawns"
        ''' <summary>
        ''' Название команды
        ''' </summary>
        Public Const MoveClaimFromPawns = "MoveClaimFromPawns"
        ''' <summary>
        ''' Название команды
        ''' </summary>
        Public Const MoveClaimToPenalties = "MoveClaimToPenalties"
        ''' <summary>
        ''' Название команды
        ''' </summary>
        Public Const MoveDraftToOtherQueue = "MoveDraftToOtherQueue"
        ''' <summary>
        ''' Название команды
        ''' </summary>
        Public Const MoveClaimWithoutReasonMenu = "MoveClaimWithoutReasonMenu"
        ''' <summary>
        ''' Название команды
        ''' </summary>
        Public Const MoveClaimToFirstQueue = "MoveClaimToFirstQueue"
        ''' <summary>
        ''' Название команды
        ''' </summary>
        Public Const MoveClaimToSecondQueue = "MoveClaimToSecondQueue"
        ''' <summary>
        ''' Название команды
        ''' </summary>
        Public Const MoveClaimToThirdQueue = "MoveClaimToThirdQueue"
        ''' <summary>
        ''' Название команды
        ''' </summary>
        Public Const MoveClaimToFourthQueue = "MoveClaimToFourthQueue"
        ''' <summary>
        ''' Название команды
        ''' </summary>
        Public Const MoveClaimToOtherPart = "MoveClaimToOtherPart"
        ''' <summary>
        ''' Название команды
        ''' </summary>
        Public Const MoveClaimWithReasonMenu = "MoveClaimWithReasonMenu"
        ''' <summary>
        ''' Название команды
        ''' </summary>
        Public Const MoveClaimToOtherQueueWithReason = "MoveClaimToOtherQueueWithReason"
        ''' <summary>
        ''' Название команды
        ''' </summary>
        Public Const SetClaimGroup = "SetClaimGroup"
        ''' <summary>
        ''' Название команды
        ''' </summary>
        Public Const CreditorProps = "CreditorProps"
        ''' <summary>
        ''' Название команды
        ''' </summary>
        Public Const DeleteCreditor = "DelCreditor"
        ''' <summary>
        ''' Название команды
        ''' </summary>
        Public Const CreditorCard = "CreditorCard"
        ''' <summary>
        ''' Название команды
        ''' </summary>
        Public Const CheckRegistry = "CheckRegistry"
        ''' <summary>
        ''' Название команды
        ''' </summary>
        Public Const ImportAllQueues = "ImportAllQueues"
        ''' <summary>
        ''' Название команды
        ''' </summary>
        Public Const RegistryReportForAU = "RegistryReportForAU"
        ''' <summary>
        ''' Название команды
        ''' </summary>
        Public Const ExportExcelHistoryList As String = "ExportExcelHistoryList"

        ''' <summary>
        ''' Название команды
        ''' </summary>
        Public Const ExportExcelCreditorList = "ExportExcelCreditorList"

        ''' <summary>
        ''' Название команды
        ''' </summary>
        Public Const DistributeMenu = "DistributeMenu"
        ''' <summary>
        ''' Название команды
        ''' </summary>
        Public Const NewClaimMenu = "NewClaimMenu"
        ''' <summary>
        ''' Название команды
        ''' </summary>
        Public Const ImportMenu = "ImportMenu"
        ''' <summary>
        ''' Идентификаторы вкладок для реестра обычных требований
        ''' </summary>
        Private Shared ReadOnly C_CLAIM_TABs_ID As String() = New String() {"Distribute1", "Distribute2", "Distribute3_1", "Distribute3_2", "Distribute3_3", "Distribute3_4", "Distribute41", "Distribute42", "Distribute43_1", "Distribute43_2", "Distribute43_3", "Distribute43_4"}
        ''' <summary>
        ''' Идентификаторы вкладок для реестра обычных требований для Строительства
        ''' </summary>
        Private Shared ReadOnly C_CLAIM_TABs_ID_TRUSTEE As String() = New String() {"Distribute1", "Distribute2", "Distribute10_1", "Distribute10_2", "Distribute10_3", "Distribute10_4", "Distribute3_1", "Distribute3_2", "Distribute3_3", "Distribute3_4", "Distribute41", "Distribute42", "Distribute43_1", "Distribute43_2", "Distribute43_3", "Distribute43_4", "Distribute44_1", "Distribute44_2", "Distribute44_3", "Distribute44_4"}
        ''' <summary>
        ''' Идентификаторы вкладок для реестра кредиторов
        ''' </summary>
        Private Shared ReadOnly C_CREDITOR_TABs_ID As String() = New String() {"Distribute1", "Distribute2", "Distribute3_1", "Distribute3_2", "Distribute3_3", "Distribute3_4"}
        ''' <summary>
        ''' Идентификаторы кнопок добавления требования для реестра обычных требований
        ''' </summary>
        Public Shared NewClaimQueueNamesStandard As String() = New String() {"NewClaim1", "NewClaim2", "NewClaim3_1", "NewClaim3_2", "NewClaim3_3", "NewClaim3_4", "NewClaim41", "NewClaim42", "NewClaim43_1", "NewClaim43_2", "NewClaim43_3", "NewClaim43_4"}
        ''' <summary>
        ''' Идентификаторы кнопок добавления требования для реестра обычных требований для Строительства
        ''' </summary>
        Public Shared NewClaimQueueNamesBuilder As String() = New String() {"NewClaim1", "NewClaim2", "NewClaim10_1", "NewClaim10_2", "NewClaim10_3", "NewClaim10_4", "NewClaim3_1", "NewClaim3_2", "NewClaim3_3", "NewClaim3_4", "NewClaim41", "NewClaim42", "NewClaim43_1", "NewClaim43_2", "NewClaim43_3", "NewClaim43_4", "NewClaim44_1", "NewClaim44_2", "NewClaim44_3", "NewClaim44_4"}
        ''' <summary>
        ''' Идентификаторы кнопок добавления требования для реестра кредиторов
        ''' </summary>
        Public Shared NewClaimQueueNamesBasic As String() = New String() {"NewClaim1", "NewClaim2", "NewClaim3_1", "NewClaim3_2", "NewClaim3_3", "NewClaim3_4"}
        ''' <summary>
        ''' Идентификаторы вкладок для импорта в реестр обычных требований
        ''' </summary>
        Private Shared ReadOnly C_IMPORT_TABs_ID As String() = New String() {"Import1", "Import2", "Import3_1", "Import3_2", "Import3_3", "Import3_4", "Import41", "Import42", "Import43_1", "Import43_2", "Import43_3", "Import43_4"}
        ''' <summary>
        ''' Идентификаторы вкладок для импорта в реестр обычных требований для Строительства
        ''' </summary>
        Private Shared ReadOnly C_IMPORT_TABs_ID_TRUSTEE As String() = New String() {"Import1", "Import2", "Import10_1", "Import10_2", "Import10_3", "Import10_4", "Import3_1", "Import3_2", "Import3_3", "Import3_4", "Import41", "Import42", "Import43_1", "Import43_2", "Import43_3", "Import43_4", "Import44_1", "Import44_2", "Import44_3", "Import44_4"}
        ''' <summary>
        ''' Идентификаторы вкладок для импорта в реестр кредиторов
        ''' </summary>
        Private Shared ReadOnly C_IMPORT_CREDITOR_TABs_ID As String() = New String() {"Import1", "Import2", "Import3_1", "Import3_2", "Import3_3", "Import3_4"}
        ''' <summary>
        ''' Id'шники назначенных ролей на вкладки
        ''' </summary>
        Private Shared ReadOnly C_ROLE_TABs As Byte(,) = {{1, 1}, {2, 1},
                {3, 1}, {3, 2}, {3, 3}, {3, 4},
                {41, 1}, {42, 1}, {43, 1}, {43, 2}, {43, 3}, {43, 4}}
        ''' <summary>
        ''' Id'шники и тип кредитора назначенных ролей на вкладки
        ''' </summary>
        Private Shared ReadOnly C_ROLE_TABs_TRUSTEE As Byte(,) = {{1, 1}, {2, 1}, {10, 1}, {10, 2}, {10, 3}, {10, 4},
                {3, 1}, {3, 2}, {3, 3}, {3, 4},
                {41, 1}, {42, 1}, {43, 1}, {43, 2}, {43, 3}, {43, 4}, {44, 1}, {44, 2}, {44, 3}, {44, 4}}

        ''' <summary>
        ''' Id'шники назначенных ролей на вкладки в реестре кредиторов
        ''' </summary>
        Private Shared ReadOnly C_ROLE_TABs_CREDITOR As Byte(,) = {{1, 1}, {2, 1}, {3, 1}, {3, 2}, {3, 3}, {3, 4}}

        ''' <summary>
        ''' Возвращает массив кнопок добавления требования
        ''' </summary>
        ''' <param name="aViewType"></param>
        ''' <returns></returns>
        Public Shared Function GetNewClaimQueueNames(ByVal aViewType As ObjectKind) As String()
            ' Physical shares the standard set of 12 ids. Builder adds queues 10 and 44 for 20
            ' ids. Any other kind returns Nothing. The array returned is the public shared field
            ' itself, so changing its elements changes them for every caller.
            Select Case aViewType
                Case ObjectKind.Standart, ObjectKind.Physical
                    Return NewClaimQueueNamesStandard
                Case ObjectKind.Builder
                    Return NewClaimQueueNamesBuilder
            End Select
            Return Nothing
        End Function
        ''' <summary>
        ''' Возвращает массив вкладок требований
        ''' </summary>
        ''' <param name="aViewType"></param>
        ''' <returns></returns>
        Public Shared Function GetDistributeQueueCodes(ByVal aViewType As ObjectKind) As Byte(,)
            ' Rows are {queue, subtype} pairs in the same order as the ids from
            ' GetDistributeQueueNames for the same kind, so row i matches id i. For example, {3,
            ' 2} goes with "Distribute3_2" and {41, 1} with "Distribute41". A new queue has to go
            ' into both tables at the same position. Queues with a single subtype (1, 2, 41, 42)
            ' use ids without the "_n" suffix.
            Select Case aViewType
                Case ObjectKind.Standart, ObjectKind.Physical
                    Return C_ROLE_TABs
                Case ObjectKind.Builder
                    Return C_ROLE_TABs_TRUSTEE
            End Select
            Return Nothing
        End Function
        ''' <summary>
        ''' Возвращает массив вкладок проставления группы
        ''' </summary>
        ''' <param name="aViewType"></param>
        ''' <returns></returns>
        Public Shared Function GetDistributeQueueNames(ByVal aViewType As ObjectKind) As String()
            ' The ids are in the same order as the rows of GetDistributeQueueCodes: 12 for
            ' standard and physical, 20 for builder. Other kinds return Nothing.
            Select Case aViewType
                Case ObjectKind.Standart, ObjectKind.Physical
                    Return C_CLAIM_TABs_ID
                Case ObjectKind.Builder
                    Return C_CLAIM_TABs_ID_TRUSTEE
            End Select
            Return Nothing
        End Function
        ''' <summary>
        ''' Возвращает массив всех идентификаторов вкладок импорта
        ''' </summary>
        ''' <param name="aViewType"></param>
        ''' <returns></returns>
        Public Shared Function GetImportQueueNames(ByVal aViewType As ObjectKind) As String()
            ' Unlike the other getters, Physical here gets the creditor-registry import set of six
            ' tabs (queues 1, 2 and 3 only), not the standard set. Other kinds return Nothing.
            Select Case aViewType
                Case ObjectKind.Standart
                    Return C_IMPORT_TABs_ID
                Case ObjectKind.Builder
                    Return C_IMPORT_TABs_ID_TRUSTEE
                Case ObjectKind.Physical
                    Return C_IMPORT_CREDITOR_TABs_ID
            End Select
            Return Nothing
        End Function

    End Class
End Namespace
