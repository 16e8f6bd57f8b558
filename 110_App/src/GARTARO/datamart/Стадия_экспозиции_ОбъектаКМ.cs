using System.Windows.Forms;
using App.Bridge;
using App.Resources;

namespace gartaro.datamart
{
    /// <summary>
    /// The sale stages offered for an exposed item. Every public static string field here becomes a
    /// combo item, so any new field appears automatically.
    /// </summary>
    public static class Стадия_экспозиции_ОбъектаКМ
    {
        public static void FillComboBox(ComboBox comboBox)
        {
            ConstantComboFiller.FillFromStaticStrings(typeof(Стадия_экспозиции_ОбъектаКМ), comboBox);
        }

        /// <summary>
        /// The fields are not readonly; assigning to one changes what later combo fills show.
        /// </summary>
        public static string Инвентаризация = StringTable.aKm();
        public static string Отсутствие = StringTable.beJ();
        public static string Выбыло = StringTable.bej();
        public static string На_продажу = StringTable.beK();
        public static string Без_торгов = StringTable.bek();
        public static string Без_торгов_покупается = StringTable.beL();
        public static string Продано = StringTable.BRQ();
        public static string Торги1 = StringTable.bel();
        public static string Торги1_завершены = StringTable.beM();
        public static string Торги1_покупается = StringTable.bem();
        public static string Торги2 = StringTable.beN();
        public static string Торги2_завершены = StringTable.ben();
        public static string Торги2_покупается = StringTable.beO();
        public static string Торги3 = StringTable.Bdz();
        public static string Торги3_завершены = StringTable.beo();
        public static string Торги3_покупается = StringTable.beP();
    }
}
