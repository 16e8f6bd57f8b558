' Supplies the receiving-payments code with an owner window, a caller-supplied save callback, the
' lite-edition flag and modal contact-edit dialogs for banks and payment receivers. Both dialog
' methods show a ContactEditForm owned by the stored window. On OK, they turn the first contact in
' the form's cache into a domain model. The stored window also lets the code check whether it runs
' inside a mass-repayment form.
Imports GARTARO.Data.CS.Debtor.Model
Imports OBVEVO.Domain.Debtor.ReceivingPayments
Imports OBVEVO.Domain.Bank
Imports OBVEVO.Data
Imports GARTARO.Data.CS.LivingWage.Model
Imports GARTARO.Data.CS.LivingWage.Forms

Namespace ManagerProcedureForms
  Public Class ReceivingPaymentsBridge
    Implements IReceivingPaymentsBridge
    Private ReadOnly _ownerWindow As IWin32Window
    Private ReadOnly _saveDebtorMethod As System.Action

    Public Sub New(ownerWindow As IWin32Window, saveDebtorMethod As System.Action)
      _ownerWindow = ownerWindow
      _saveDebtorMethod = saveDebtorMethod
    End Sub

    ReadOnly Property OwnerWindow As IWin32Window Implements IReceivingPaymentsBridge.OwnerWindow
      Get
        Return _ownerWindow
      End Get
    End Property


    ReadOnly Property SaveDebtorMethod As System.Action Implements IReceivingPaymentsBridge.SaveDebtorMethod
      Get
        Return _saveDebtorMethod
      End Get
    End Property

    ReadOnly Property IsLiteVersion As Boolean Implements IReceivingPaymentsBridge.IsLiteVersion
      Get
        Return OBVEVO.Common.Common.g_IsLite
      End Get
    End Property

    Public Function EditBank(bank As BankInfo) As BankInfo Implements IReceivingPaymentsBridge.EditBank
      Dim contactId As Guid? = Nothing
      ' Guid.Parse throws FormatException for a non-empty ContactId that is not a valid GUID.
      If bank IsNot Nothing AndAlso Not String.IsNullOrEmpty(bank.ContactId) Then
        contactId = Guid.Parse(bank.ContactId)
      End If

      Dim dialog As ContactEditForm
      ' A bank with a contact id opens that contact for editing. Otherwise a blank new-bank form
      ' opens.
      If contactId.HasValue Then
        dialog = New ContactEditForm(contactId.Value)
      Else
        dialog = New ContactEditForm(DBCommon.ContactType.Bank)
        If bank IsNot Nothing AndAlso Not bank.IsEmpty Then
          ' The copy runs in the Load handler, just before the dialog first shows. A non-empty
          ' bank without a saved contact therefore starts the new contact with its known details.
          AddHandler dialog.Load, Sub()
                                    dialog.txtBIK.Text = bank.BIK
                                    dialog.txtFullName.Text = bank.Name
                                    dialog.txtINN.Text = bank.INN
                                    dialog.txtDirector.Text = bank.Director
                                    dialog.txtKPP.Text = bank.KPP
                                    dialog.txtOgrn.Text = bank.OGRN
                                    dialog.txtKod.Text = bank.CorrespodentAccount
                                  End Sub
        End If
      End If

      If (dialog.ShowDialog(_ownerWindow) = DialogResult.OK) Then
        Return DebtorAccountHelper.ConstructBankModel(dialog.ContactCache.Contact.FirstOrDefault)
      End If

      ' Cancelling returns the argument unchanged, which may be Nothing.
      Return bank
    End Function

    Public Function EdiReceiver(Optional contactId As Guid? = Nothing) As PaymentReceiver Implements IReceivingPaymentsBridge.EdiReceiver
      ' Without an id the dialog creates a new person contact instead of editing one.
      Dim dialog As ContactEditForm = If(contactId.HasValue, New ContactEditForm(contactId.Value), New ContactEditForm(DBCommon.ContactType.Person))

      If (dialog.ShowDialog(_ownerWindow) = DialogResult.OK) Then
        Return DebtorAccountHelper.ConstructPaymentReceiver(dialog.ContactCache.Contact.FirstOrDefault)
      End If

      ' Unlike EditBank, cancelling here yields Nothing, so callers must check for it.
      Return Nothing
    End Function

    Public Function GetMassiveRepaymentBridge() As IMassiveRepaymentBridge Implements IReceivingPaymentsBridge.GetMassiveRepaymentBridge
      ' Each call builds a fresh bridge instance.
      Return New LivingWageRepaymentBridge()
    End Function

    Public Function CheckIsOwnerRecursive() As Boolean Implements IReceivingPaymentsBridge.CheckIsOwnerRecursive
      Dim ownerForm As Form = TryCast(_ownerWindow, Form)

      ' True only when the owner window is a Form whose own owner is a FormMassiveRepayments. A
      ' non-Form owner or a form without an owner gives False.
      Return ownerForm IsNot Nothing AndAlso TypeOf ownerForm.Owner Is FormMassiveRepayments
    End Function
  End Class
End Namespace
