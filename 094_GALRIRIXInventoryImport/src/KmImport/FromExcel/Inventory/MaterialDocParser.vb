Imports GALRIRIX.KmImport

Namespace KmImport.FromExcel.Inventory

   ''' <summary>
   ''' Инвентаризационная опись товарно-материальных ценностей (унифицированная форма ИНВ-3): наименование,
   ''' номенклатурный номер, единица измерения и данные бухгалтерского учета (количество, сумма).
   ''' </summary>
   Public Class MaterialDocParser
      Inherits InventoryDocParser

      Friend Shared ReadOnly NameField As New InventoryField("Наименование", InventoryFieldUse.Required, {"наименование"}, "единиц")
      Friend Shared ReadOnly CodeField As New InventoryField("Номенклатурный номер", InventoryFieldUse.Required, {"номенклатурн"})
      Friend Shared ReadOnly UnitField As New InventoryField("Единица измерения", InventoryFieldUse.Optional, {"единиц"}, "код")
      Friend Shared ReadOnly CountField As New InventoryField("По данным бухгалтерского учета: количество", InventoryFieldUse.Optional, {"бухгалтерск", "количеств"})
      Friend Shared ReadOnly SumField As New InventoryField("По данным бухгалтерского учета: сумма", InventoryFieldUse.Column, {"бухгалтерск", "сумм"})

      Public Sub New(docReader As Interop.ExcelReader)
         MyBase.New(docReader)
      End Sub

      Protected Overrides ReadOnly Property Fields() As InventoryField()
         Get
            Return {NameField, CodeField, UnitField, CountField, SumField}
         End Get
      End Property

      Protected Overrides Function CreateLineParser() As ILineParser
         Return New MaterialLineParser(Me)
      End Function

   End Class

   ''' <summary>
   ''' Строка описи товарно-материальных ценностей; код в комментарии, как у материалов из 1С, по нему
   ''' импорт узнает уже добавленные.
   ''' </summary>
   Public Class MaterialLineParser
      Inherits InventoryLineParser

      Public Sub New(docParser As MaterialDocParser)
         MyBase.New(docParser)
      End Sub

      Protected Overrides Function ParseLine() As IKmItem
         Dim item As New KmItemMaterial()
         item.InventoryNumber = RequiredText(MaterialDocParser.CodeField)
         item.Name = RequiredText(MaterialDocParser.NameField)
         item.CountUnit = Text(MaterialDocParser.UnitField)
         item.Count = Number(MaterialDocParser.CountField)
         item.PriceBalance = Number(MaterialDocParser.SumField)
         item.Comment = String.Format("Код {0}. Импортировано из Excel", item.InventoryNumber)
         Return item
      End Function

   End Class

End Namespace
