/*
 * Settable holder for one bank's reference data, read through IBankRefItem. Each property passes
 * straight through to its field, and each field is null until assigned.
 */
namespace GALRIRIX.Interop.Application1C.Import.Km.Money
{
    public class BankRefItem : IBankRefItem
    {
 #region ПОЛЯ
        private string _name;
        private string _bik;
        private string _legaladdress;
        private string _phone;
        private string _corr;
        private string _code;
 #endregion

 #region Конструкторы области КОНСТРУКТОРЫ
        public BankRefItem() {
        }
 #endregion
 #region ОБЩИЕ СВОЙСТВА
        /// <summary>
        /// The lowercase property names must match IBankRefItem exactly; renaming one breaks the
        /// interface implementation.
        /// </summary>
        public string name { 
            get { return _name; } 
            set { _name = value; }
        }

        public string bik { 
            get{ return _bik; } 
            set { _bik = value; }
        }

        public string legaladdress { 
            get { return _legaladdress; }
            set {  _legaladdress = value; }
        }

        public string phone { 
            get { return _phone; }
            set { _phone = value; }
        }

        public string corr { 
            get { return _corr; }
            set { _corr = value; }
        }

        public string code { 
            get { return _code; }
            set { _code = value; }
        }

 #endregion
    }
}
