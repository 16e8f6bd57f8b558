using System;
using System.Web.Script.Serialization;
using System.Text;

namespace gartaro.datamart
{
    /// <summary>
    /// One exposed property item, with the identity and description that are uploaded to the site.
    /// </summary>
    public class ОбъектКМ_для_экспозиции : Данные_вкладки_экспозиция_объекта_КМ
    {
        public string ID_Object;
        public string Краткое_наименование;
        public string Развёрнутое_описание;
        public string Адрес;
        public string ОКАТО;

        /// <summary>
        /// Builds a canonical JSON form for change detection. Display-only fields are nulled and
        /// the lists are sorted by code and id, so reordering items or renaming them does not
        /// change the digest.
        /// </summary>
        public string ToJson()
        {
            System.Web.Script.Serialization.JavaScriptSerializer serializer = new JavaScriptSerializer();
            // The work is done on a deep copy, because nulling fields and sorting here must not
            // change this object.
            ОбъектКМ_для_экспозиции copy = new ОбъектКМ_для_экспозиции();
            CopyFields(this, copy);
            foreach (Efrsb_property_class propertyClass in copy.КлассификацияЕФРСБ)
            {
                propertyClass.name = null;
            }

            copy.КлассификацияЕФРСБ.Sort((Efrsb_property_class left, Efrsb_property_class right) =>
                string.Compare(left.code, right.code));
            foreach (ExposureRecipientPro pro in copy.Круг_лиц_с_доступом.SelectedPro)
            {
                pro.name = null;
                pro.url = null;
                pro.descr = null;
            }

            copy.Круг_лиц_с_доступом.SelectedPro.Sort((ExposureRecipientPro left, ExposureRecipientPro right) =>
                string.Compare(left.id, right.id));
            return serializer.Serialize(copy);
        }

        /// <summary>
        /// The MD5 of the UTF-8 canonical JSON, compared against the stored digest to decide
        /// whether the item needs uploading again.
        /// </summary>
        public string md5()
        {
            string json = ToJson();
            return Hash.md5(Encoding.UTF8.GetBytes(json));
        }

        public static void CopyFields(ОбъектКМ_для_экспозиции source, ОбъектКМ_для_экспозиции target)
        {
            Данные_вкладки_экспозиция_объекта_КМ.CopyFrom(source, target);
            target.ID_Object = source.ID_Object;
            target.Краткое_наименование = source.Краткое_наименование;
            target.Развёрнутое_описание = source.Развёрнутое_описание;
            target.Адрес = source.Адрес;
            target.ОКАТО = source.ОКАТО;
        }
    }
}
