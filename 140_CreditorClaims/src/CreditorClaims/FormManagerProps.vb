' Declares the state shared by the parts of a partial Windows Forms form: loaded data sets, a
' props table, flags, a list of СРО entries and fixed Russian texts for the insurance and address
' hints.
Imports System.ComponentModel
Imports OBVEVO.Data
Imports Interop.Mimelio.efrsb

Namespace CreditorClaims
<System.Runtime.InteropServices.ComVisible(True)>
Partial Public Class FormManagerProps
    Inherits System.Windows.Forms.Form

    'Является обязательной для конструктора форм Windows Forms

    Protected IsCreating As Boolean
    Protected ManagerData As ManagerDS
    Protected DocumentData As DocumentDS
    Protected HeaderData As HeaderDS
    Protected _propsTable As InternalDS.PropsDataTable
    Protected IsMandatoryCheck As Boolean
    Protected HasPhoto As Boolean
    Protected _sroList As IList(Of СРО)
    Private Const InsuranceHintText As String = "Кликните, чтобы указать данные договора страхования ответственности"
    Private Const InsuranceExpiredText As String = "Истек срок договора страхования ответственности"
    ''' <summary>
    ''' The two placeholders are filled in order, so formatting with values A and B yields text
    ''' ending "с A B".
    ''' </summary>
    Private Const InsuranceContractFormat As String = "Договор страхования ответственности с {0} {1}"
    ''' <summary>
    ''' In Visual Basic, the doubled quotes put literal quote marks around the button name.
    ''' </summary>
    Private Const SroAddressHint As String = "Нажмите кнопку ""Редактировать"" и введите адрес СРО"
    Private HasSignature As Boolean
    Private _isSaving As Boolean

End Class
End Namespace
