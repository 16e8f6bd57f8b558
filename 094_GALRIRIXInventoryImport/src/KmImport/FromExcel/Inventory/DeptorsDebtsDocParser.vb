Imports GALRIRIX.KmImport

Namespace KmImport.FromExcel.Inventory

   ''' <summary>
   ''' Перечень дебиторской задолженности: наименование дебитора, ИНН, адрес, счет учета, сумма и дата
   ''' задолженности.
   ''' </summary>
   Public Class DeptorsDebtsDocParser
      Inherits InventoryDocParser

      Friend Shared ReadOnly NameField As New InventoryField("Наименование дебитора", InventoryFieldUse.Required, {"наименование"})
      Friend Shared ReadOnly InnField As New InventoryField("ИНН", InventoryFieldUse.Optional, {"инн"})
      Friend Shared ReadOnly AddressField As New InventoryField("Адрес", InventoryFieldUse.Optional, {"адрес"})
      Friend Shared ReadOnly AccountField As New InventoryField("Счет", InventoryFieldUse.Optional, {"счет"}, "наименование")
      Friend Shared ReadOnly SumField As New InventoryField("Сумма задолженности", InventoryFieldUse.Column, {"сумм"})
      Friend Shared ReadOnly DateField As New InventoryField("Дата", InventoryFieldUse.Optional, {"дата"})

      Public Sub New(docReader As Interop.ExcelReader)
         MyBase.New(docReader)
      End Sub

      Protected Overrides ReadOnly Property Fields() As InventoryField()
         Get
            Return {NameField, InnField, AddressField, AccountField, SumField, DateField}
         End Get
      End Property

      Protected Overrides Function CreateLineParser() As ILineParser
         Return New DeptorsDebtsLineParser(Me)
      End Function

   End Class

   ''' <summary>
   ''' Строка перечня дебиторской задолженности.
   ''' </summary>
   Public Class DeptorsDebtsLineParser
      Inherits InventoryLineParser

      Public Sub New(docParser As DeptorsDebtsDocParser)
         MyBase.New(docParser)
      End Sub

      Protected Overrides Function ParseLine() As IKmItem
         Dim item As New KmItemDebtorDebt()
         item.Name = RequiredText(DeptorsDebtsDocParser.NameField)
         item.INN = Text(DeptorsDebtsDocParser.InnField)
         item.Adress = Text(DeptorsDebtsDocParser.AddressField)
         item.BuhAccount = Text(DeptorsDebtsDocParser.AccountField)
         item.PriceBalance = Number(DeptorsDebtsDocParser.SumField)
         item.DebtDate = DateOf(DeptorsDebtsDocParser.DateField)
         item.Comment = "Импортировано из Excel"
         Return item
      End Function

   End Class

End Namespace
