' MainController reports whether a navigation command should appear checked by comparing the
' command name with AMAState.CurrentSection. Leaf commands are checked only when their own section
' is current, and group commands are checked when any of their subsections is current, so one
' section can check several commands at once. Names not matched here go to the base controller.
Imports OBVEVO.UIBase
Imports Interop.Datamart

Namespace ManagerProcedureForms

    Partial Public Class MainController
        Inherits AMABaseController
        Implements IDatamartSender


        ''' <summary>
        ''' Returns True when the command matches the current section. For example, with
        ''' CurrentSection "RegistryCreditorCurSection", the commands "RegistryCurSection",
        ''' "RegistryCreditorCurSection" and "CashOperationsSection" all return True, while
        ''' "RegistrySection" returns False.
        ''' </summary>
        Public Overrides Function CheckedCommand(ByVal commandName As String) As Boolean
            Select Case commandName
                ' Each leaf case compares CurrentSection with the same literal as its command
                ' name, so renaming a section means changing both strings together.
                Case "ActionSection" : Return AMAState.CurrentSection = "ActionSection"
                Case "ActionNameSection" : Return AMAState.CurrentSection = "ActionNameSection"
                Case "ActionGroupSection" : Return AMAState.CurrentSection = "ActionGroupSection"
                Case "ContactSection" : Return AMAState.CurrentSection = "ContactSection"
                Case "ContactSectionByType" : Return AMAState.CurrentSection = "ContactSectionByType"
                Case "ContactSectionByProcedure" : Return AMAState.CurrentSection = "ContactSectionByProcedure"
                ' The group command "RegistrySection" covers only the claim and creditor sections.
                ' The currency and buildings registry sections are not included, so they do not
                ' check this command.
                Case "RegistrySection" : Return AMAState.CurrentSection = "RegistryClaimSection" OrElse AMAState.CurrentSection = "RegistryCreditorSection"
                Case "RegistryClaimSection" : Return AMAState.CurrentSection = "RegistryClaimSection"
                Case "RegistryCreditorSection" : Return AMAState.CurrentSection = "RegistryCreditorSection"
                ' The currency group is separate from "RegistrySection", so a currency section
                ' never checks the plain registry group.
                Case "RegistryCurSection" : Return AMAState.CurrentSection = "RegistryClaimCurSection" OrElse AMAState.CurrentSection = "RegistryCreditorCurSection"
                Case "RegistryClaimCurSection" : Return AMAState.CurrentSection = "RegistryClaimCurSection"
                Case "RegistryCreditorCurSection" : Return AMAState.CurrentSection = "RegistryCreditorCurSection"
                ' This group has three members, including the object buildings section. The other
                ' registry groups have only claim and creditor members.
                Case "RegistryBuildingsSection" : Return AMAState.CurrentSection = "RegistryClaimBuildingsSection" OrElse AMAState.CurrentSection = "RegistryCreditorBuildingsSection" OrElse AMAState.CurrentSection = "RegistryObjectBuildingsSection"
                Case "RegistryClaimBuildingsSection" : Return AMAState.CurrentSection = "RegistryClaimBuildingsSection"
                Case "RegistryCreditorBuildingsSection" : Return AMAState.CurrentSection = "RegistryCreditorBuildingsSection"
                Case "RegistryObjectBuildingsSection" : Return AMAState.CurrentSection = "RegistryObjectBuildingsSection"
                ' The mail group lists all six mail subsections. A new mail section must be added
                ' both here and as its own case.
                Case "MailSection" : Return AMAState.CurrentSection = "MailOutSection" OrElse AMAState.CurrentSection = "MailRegistrySection" OrElse AMAState.CurrentSection = "MailInSection" OrElse AMAState.CurrentSection = "MailAgreementSection" OrElse AMAState.CurrentSection = "MailOrderSection" OrElse AMAState.CurrentSection = "MailOtherSection"
                Case "MailInSection" : Return AMAState.CurrentSection = "MailInSection"
                Case "MailOutSection" : Return AMAState.CurrentSection = "MailOutSection"
                Case "MailRegistrySection" : Return AMAState.CurrentSection = "MailRegistrySection"
                Case "MailAgreementSection" : Return AMAState.CurrentSection = "MailAgreementSection"
                Case "MailOrderSection" : Return AMAState.CurrentSection = "MailOrderSection"
                Case "MailOtherSection" : Return AMAState.CurrentSection = "MailOtherSection"
                ' The "Massa" group also covers sections without the Massa prefix, such as
                ' "PersonalItemList", "Auction" and "Auction2". Only "MassaDeptorsPropertySection"
                ' has its own case below.
                Case "MassaSection" : Return AMAState.CurrentSection = "MassaAllSectionByGroup" OrElse AMAState.CurrentSection = "MassaAllSectionByList" OrElse AMAState.CurrentSection = "MassaDeptorsPropertySection" OrElse AMAState.CurrentSection = "PersonalItemList" OrElse AMAState.CurrentSection = "Auction" OrElse AMAState.CurrentSection = "Auction2"
                Case "MassaDeptorsPropertySection" : Return AMAState.CurrentSection = "MassaDeptorsPropertySection"
                Case "FASection" : Return AMAState.CurrentSection = "FASection"
                Case "AccountingSection" : Return AMAState.CurrentSection = "AccountingAllSection" OrElse AMAState.CurrentSection = "AccountingIncomeSection" OrElse AMAState.CurrentSection = "AccountingOutcomeSection" OrElse AMAState.CurrentSection = "AccountingSummarySection"
                Case "AccountingAllSection" : Return AMAState.CurrentSection = "AccountingAllSection"
                Case "AccountingIncomeSection" : Return AMAState.CurrentSection = "AccountingIncomeSection"
                Case "AccountingOutcomeSection" : Return AMAState.CurrentSection = "AccountingOutcomeSection"
                Case "AccountingSummarySection" : Return AMAState.CurrentSection = "AccountingSummarySection"
                ' One member of the assembly group is a Russian-text literal rather than an
                ' identifier-style name. It must stay identical to the literal in its own case and
                ' wherever CurrentSection is assigned.
                Case "AssemblySection" : Return AMAState.CurrentSection = "AssemblyCreditorSection" OrElse AMAState.CurrentSection = "«Перейти в раздел электронных собраний кредиторов»" OrElse AMAState.CurrentSection = "AssemblyCommitteeCreditorSection" OrElse AMAState.CurrentSection = "AssemblyWorkerSection" OrElse AMAState.CurrentSection = "AssemblyDevelopers"
                Case "AssemblyCreditorSection" : Return AMAState.CurrentSection = "AssemblyCreditorSection"
                ' The command name and the section name are the same Russian literal, so matching
                ' depends on the exact characters, including the guillemets.
                Case "«Перейти в раздел электронных собраний кредиторов»" : Return AMAState.CurrentSection = "«Перейти в раздел электронных собраний кредиторов»"
                Case "AssemblyCommitteeCreditorSection" : Return AMAState.CurrentSection = "AssemblyCommitteeCreditorSection"
                Case "AssemblyWorkerSection" : Return AMAState.CurrentSection = "AssemblyWorkerSection"
                Case "AssemblyDevelopers" : Return AMAState.CurrentSection = "AssemblyDevelopers"
                ' The analytics sections have no leaf cases in this method, so only the group
                ' command can be checked from here.
                Case "AnalyticsSection" : Return AMAState.CurrentSection = "AnalyticsCardIndex" OrElse AMAState.CurrentSection = "AnalyticsRequestHistoryWEB" OrElse AMAState.CurrentSection = "AnalyticsProfile"
                ' This group overlaps two others. It shares the two registry currency sections
                ' with "RegistryCurSection" and all four accounting sections with
                ' "AccountingSection", so those sections check both groups.
                Case "CashOperationsSection" : Return AMAState.CurrentSection = "RegistryClaimCurSection" OrElse AMAState.CurrentSection = "RegistryCreditorCurSection" OrElse AMAState.CurrentSection = "AccountingAllSection" OrElse AMAState.CurrentSection = "AccountingIncomeSection" OrElse AMAState.CurrentSection = "AccountingOutcomeSection" OrElse AMAState.CurrentSection = "AccountingSummarySection"
                Case Else
                    ' Unmatched names are passed to the base implementation, but this method
                    ' returns False for them whatever the base returns.
                    Call MyBase.CheckedCommand(commandName)
                    Return False
            End Select
        End Function
    End Class

End Namespace
