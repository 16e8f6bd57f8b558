' Connects the receiving-payments screens to the host's contact editor and living-wage services.
' The constructor stores the owner window and a debtor-save callback, which are handed out
' unchanged through read-only properties. EditBank and EdiReceiver open ContactEditForm modally
' over that owner and turn the saved contact row into a bank model or payment receiver through
' DebtorAccountHelper, disposing each form in a Finally block. CheckIsOwnerRecursive looks at the
' owner window's own owner to tell whether the screen sits under FormMassiveRepayments.
Imports GARTARO.Data.CS.Debtor.Model
Imports GARTARO.Data.CS.LivingWage.Forms
Imports GARTARO.Data.CS.LivingWage.Model
Imports OBVEVO.Common.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.DBCommon
Imports OBVEVO.Data.DBCommon.ContactType
Imports OBVEVO.Domain.Debtor.ReceivingPayments

Namespace CreditorClaims

    Public Class ReceivingPaymentsBridge : Implements IReceivingPaymentsBridge

        Private ReadOnly _ownerWindow As IWin32Window
        Private ReadOnly _saveDebtorMethod As Action

        Public Sub New(ByVal ownerWindow As IWin32Window, ByVal saveDebtorMethod As Action)
            _ownerWindow = ownerWindow
            _saveDebtorMethod = saveDebtorMethod
        End Sub

        Public ReadOnly Property OwnerWindow As IWin32Window Implements IReceivingPaymentsBridge.OwnerWindow
            Get
                Return _ownerWindow
            End Get
        End Property

        Public ReadOnly Property SaveDebtorMethod As Action Implements IReceivingPaymentsBridge.SaveDebtorMethod
            Get
                Return _saveDebtorMethod
            End Get
        End Property

        Public ReadOnly Property IsLiteVersion As Boolean Implements IReceivingPaymentsBridge.IsLiteVersion
            Get
                ' Reads the global g_IsLite on each access.
                Return g_IsLite
            End Get
        End Property

        Public Function EditBank(bank As OBVEVO.Domain.Bank.BankInfo) As OBVEVO.Domain.Bank.BankInfo Implements IReceivingPaymentsBridge.EditBank
            Dim bankRow As ContactDS.ContactRow = Nothing
            Dim bankContactId As Guid? = Nothing
            ' A non-empty ContactId has to parse as a Guid, or Guid.Parse throws FormatException
            ' before any form opens.
            If bank IsNot Nothing AndAlso Not String.IsNullOrEmpty(bank.ContactId) Then
                bankContactId = Guid.Parse(bank.ContactId)
            End If
            Dim bankForm As ContactEditForm
            ' A known contact opens for editing; otherwise a blank bank contact form is created.
            If bankContactId.HasValue Then
                bankForm = New ContactEditForm(bankContactId.Value)
            Else
                bankForm = New ContactEditForm(ContactType.Bank)
                If bank IsNot Nothing AndAlso Not bank.IsEmpty Then
                    ' Values from an unsaved, non-empty bank model are copied into the new form's
                    ' fields when it loads, so the operator starts from them; txtKod receives the
                    ' correspondent account.
                    AddHandler bankForm.Load, Sub()
                                                  bankForm.txtBIK.Text = bank.BIK
                                                  bankForm.txtFullName.Text = bank.Name
                                                  bankForm.txtINN.Text = bank.INN
                                                  bankForm.txtDirector.Text = bank.Director
                                                  bankForm.txtKPP.Text = bank.KPP
                                                  bankForm.txtOgrn.Text = bank.OGRN
                                                  bankForm.txtKod.Text = bank.CorrespodentAccount
                                              End Sub
                End If
            End If

            Try
            ' On OK the first row of the form's contact cache becomes the new bank model; on
            ' Cancel the bank passed in comes back as is, possibly Nothing.
            If bankForm.ShowDialog(_ownerWindow) = DialogResult.OK Then
                bankRow = bankForm.ContactCache.Contact.FirstOrDefault
                Return DebtorAccountHelper.ConstructBankModel(bankRow)
            Else
                Return bank
            End If
            Finally
                bankForm.Dispose()
            End Try
        End Function

        Public Function EdiReceiver(Optional receiverContactId As Guid? = Nothing) As PaymentReceiver Implements IReceivingPaymentsBridge.EdiReceiver
            ' Without an id a new Person contact is created.
            Dim receiverForm = If(receiverContactId.HasValue, New ContactEditForm(receiverContactId.Value),
                                                              New ContactEditForm(DBCommon.ContactType.Person))
            Try
            ' On Cancel the method returns Nothing.
            If receiverForm.ShowDialog(_ownerWindow) = DialogResult.OK Then
                Return DebtorAccountHelper.ConstructPaymentReceiver(receiverForm.ContactCache.Contact.FirstOrDefault)
            End If
            Return Nothing
            Finally
                receiverForm.Dispose()
            End Try
        End Function

        Public Function GetMassiveRepaymentBridge() As IMassiveRepaymentBridge Implements IReceivingPaymentsBridge.GetMassiveRepaymentBridge
            ' Each call creates a new LivingWageDocumentService.
            Return New LivingWageDocumentService()
        End Function

        Public Function CheckIsOwnerRecursive() As Boolean Implements IReceivingPaymentsBridge.CheckIsOwnerRecursive
            ' False when the owner window is not a Form; only that form's direct owner is checked,
            ' not owners further up.
            Dim parent = TryCast(_ownerWindow, Form)
            Return parent IsNot Nothing AndAlso TypeOf parent.Owner Is FormMassiveRepayments
        End Function
    End Class
End Namespace
