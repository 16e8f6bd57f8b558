using System.Collections.Generic;

namespace gartaro.datamart
{
    /// <summary>
    /// The data behind the item's exposure tab: category, stage, who has access and registry
    /// classes.
    /// </summary>
    public class Данные_вкладки_экспозиция_объекта_КМ
    {
        public string Категория;
        public string Стадия;
        public ExposureRecipients Круг_лиц_с_доступом = new ExposureRecipients();
        public List<Efrsb_property_class> КлассификацияЕФРСБ = new List<Efrsb_property_class>();

        /// <summary>
        /// Replaces the target's lists in place with copies rather than sharing them, so later
        /// edits to target do not reach source.
        /// </summary>
        public static void CopyFrom(Данные_вкладки_экспозиция_объекта_КМ source, Данные_вкладки_экспозиция_объекта_КМ target)
        {
            target.Категория = source.Категория;
            target.Стадия = source.Стадия;
            ExposureRecipients.CopyFromTo(source.Круг_лиц_с_доступом, target.Круг_лиц_с_доступом);
            target.КлассификацияЕФРСБ.Clear();
            foreach (Efrsb_property_class propertyClass in source.КлассификацияЕФРСБ)
            {
                // Each class is copied through A() so that ToJson can null the names on the copy
                // without touching the original item.
                target.КлассификацияЕФРСБ.Add(propertyClass.Clone());
            }
        }
    }
}
