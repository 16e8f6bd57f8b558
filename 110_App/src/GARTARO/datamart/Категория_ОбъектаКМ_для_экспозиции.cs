using System.Windows.Forms;
using App.Bridge;
using App.Resources;

namespace gartaro.datamart
{
    /// <summary>
    /// The category values offered for an exposed item. Every public string field shows up in the
    /// combo, so adding one adds an option.
    /// </summary>
    public static class Категория_ОбъектаКМ_для_экспозиции
    {
        public static void FillComboBox(ComboBox comboBox)
        {
            ConstantComboFiller.FillFromStaticStrings(typeof(Категория_ОбъектаКМ_для_экспозиции), comboBox);
        }

        public static string Недвижимость = StringTable.beh();
        public static string Транспорт = StringTable.beI();
        public static string Оборудование = StringTable.bei();
        public static string Ценные_бумаги = StringTable.Bpw();
        public static string Дебиторка = StringTable.atJ();
        public static string Прочее = StringTable.XL();
    }
}
