Imports GALRIRIX.KmImport

Namespace KmImport.FromExcel.Inventory

   ''' <summary>
   ''' Инвентаризационная опись основных средств (унифицированная форма ИНВ-1): наименование, год выпуска,
   ''' инвентарный номер, фактическое наличие и данные бухгалтерского учета (количество, стоимость).
   ''' </summary>
   Public Class OSDocParser
      Inherits InventoryDocParser

      Friend Shared ReadOnly NameField As New InventoryField("Наименование", InventoryFieldUse.Required, {"наименование"})
      Friend Shared ReadOnly InventoryNumberField As New InventoryField("Инвентарный номер", InventoryFieldUse.Required, {"инвентарн"})
      Friend Shared ReadOnly YearField As New InventoryField("Год выпуска", InventoryFieldUse.Optional, {"год"})
      Friend Shared ReadOnly ActualCountField As New InventoryField("Фактическое наличие: количество", InventoryFieldUse.Optional, {"фактическ", "количеств"})
      Friend Shared ReadOnly ActualPriceField As New InventoryField("Фактическое наличие: стоимость", InventoryFieldUse.Optional, {"фактическ", "стоимост"})
      Friend Shared ReadOnly CountField As New InventoryField("По данным бухгалтерского учета: количество", InventoryFieldUse.Optional, {"бухгалтерск", "количеств"})
      Friend Shared ReadOnly PriceField As New InventoryField("По данным бухгалтерского учета: стоимость", InventoryFieldUse.Column, {"бухгалтерск", "стоимост"})

      Public Sub New(docReader As Interop.ExcelReader)
         MyBase.New(docReader)
      End Sub

      Protected Overrides ReadOnly Property Fields() As InventoryField()
         Get
            Return {NameField, InventoryNumberField, YearField, ActualCountField, ActualPriceField, CountField, PriceField}
         End Get
      End Property

      Protected Overrides Function CreateLineParser() As ILineParser
         Return New OSLineParser(Me)
      End Function

   End Class

   ''' <summary>
   ''' Строка описи основных средств.
   ''' </summary>
   Public Class OSLineParser
      Inherits InventoryLineParser

      Public Sub New(docParser As OSDocParser)
         MyBase.New(docParser)
      End Sub

      Protected Overrides Function ParseLine() As IKmItem
         Dim item As New KmItemOS(RequiredText(OSDocParser.InventoryNumberField), RequiredText(OSDocParser.NameField), Number(OSDocParser.PriceField))
         item.DateCreate = DateOf(OSDocParser.YearField)
         item.Count = Number(OSDocParser.CountField)
         item.ActualCount = CInt(Number(OSDocParser.ActualCountField))
         item.ActualPrice = Number(OSDocParser.ActualPriceField)
         item.Comment = "Импортировано из Excel"
         Return item
      End Function

   End Class

End Namespace
