using System;

namespace GALRIRIX.Interop.Application1C.Import.Km
{
    /// <summary>
    /// The numeric values are fixed. Default 0 is None.
    /// </summary>
    public enum typeKM
    {
        None = 0,
        OS = 1,       //Объекты основных средств
        Material = 2, //Объекты справочника материалов
        Money = 3,    //Объекты денежные средства
        Debtor = 4,   //Объекты дебиторской задолженности
        WorkInProcess = 5,    //Объекты незавершенной продукции
        NDS = 6,      //Объекты НДС
    }

    /// <summary>
    /// Интерфейс объекта Кладовая машина.
    /// </summary>
    public interface IKmItem : ICloneable
    {
        //Остаток на конец периода Приход - Расход
        double PriceBalance { get; }
        
        //Инвентарный номер (itemName)
        string InventoryNumber {get;}
        //отображаемый наименование
        string Name { get; }
        //Общее колличество
        double Count { get; }
        //Отображаемый тип
        typeKM TypeKM { get; }
        //Наименование ед. измерения: шт, у. е., т. Д.
        string CountUnit { get; }
        //Примечание
        string Comment { get; }
    }

    /// <summary>
    /// Signature of the event raised for each imported item.
    /// </summary>
    public delegate void AppendItemKm(object sender, AppendItemKmArgs e);
    
    /// <summary> Делегат для событий BeginImportKm и EndImportKm. 
    /// </summary>
    public delegate void ImportKm(object sender, EventArgs e);
}
