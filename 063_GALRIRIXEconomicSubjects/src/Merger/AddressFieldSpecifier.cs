using GALRIRIX.Merger;
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Subjects.Merger
{
    ///<summary>
    ///Класс определяет специальное поведение адресов.
    ///</summary>
    public class AddressFieldSpecifier : AChildFieldSpecifier
    {
        ///<summary>
        ///Конструктор.
        ///</summary>
        ///<param name="spec">Адрес</param>
        public AddressFieldSpecifier(IFieldSpecifier spec) : base("Адрес", spec)
        {
        }
        ///<summary>
        ///Возвращает объект
        ///</summary>
        ///<param name="o">Объект</param>
        ///<returns>Объект</returns>
        public override object GetChild(object o)
        {
            // The object must implement both ISubject and IPostAddressed. Otherwise the cast
            // throws InvalidCastException before any field is read.
            return ((IPostAddressed)((ISubject)o)).Address;            
        }
    }

    ///<summary>
    ///Класс определяет специальное поведение юридических адресов.
    ///</summary>
    public class AddressLegalFieldSpecifier : AChildFieldSpecifier
    {
        ///<summary>
        ///Конструктор.
        ///</summary>
        ///<param name="spec">Адрес</param>
        public AddressLegalFieldSpecifier(IFieldSpecifier spec) : base("Адрес", spec)
        {
        }
        ///<summary>
        ///Возвращает объект
        ///</summary>
        ///<param name="o">Объект</param>
        ///<returns>Объект</returns>
        public override object GetChild(object o)
        {
            // This reads the legal address. It throws InvalidCastException if the merged object
            // does not implement IFullAddressed.
            return ((IFullAddressed)o).LegalAddress;
        }
    }
    ///<summary>
    ///Класс определяет специальное поведение адресов
    ///</summary>
    public class AddressRealFieldSpecifier : AChildFieldSpecifier
    {
        ///<summary>
        ///Конструктор.
        ///</summary>
        ///<param name="spec">Адрес</param>
        public AddressRealFieldSpecifier(IFieldSpecifier spec)
            : base("Адрес", spec)
        {
        }
        ///<summary>
        ///Возвращает объект
        ///</summary>
        ///<param name="o">Объект</param>
        ///<returns>Объект</returns>
        public override object GetChild(object o)
        {
            // This is the same rule as the legal variant, but for the real address. The object
            // must implement IFullAddressed.
            return ((IFullAddressed)o).RealAddress;
        }
    }

}
