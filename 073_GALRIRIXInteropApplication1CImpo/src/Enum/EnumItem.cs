/*
 * Mutable holder for one enumeration item. The import loop fills it property by property, and
 * callers read it through the read-only IEnumItem.
 */
using System;

namespace GALRIRIX.Interop.Application1C.Import.Enum
{
    class EnumItem : IEnumItem
	{
 #region Поля
        private string _Identifier;
        private string _Present;
        private string _Description;
 #endregion

 #region КОНСТРУКТОРЫ
 public EnumItem()
        {

        }
 #endregion

 #region IEnumItem Members

        public String Identifier
        {
            get
            {
                return this._Identifier;
            }
            set
            {
                _Identifier = value;
            }
        }

        public string Present
        {
            get
            {
                return this._Present;
            }
            set
            {
                _Present = value;
            }
        }

        public string Description
        {
            get
            {
                return _Description;
            }
            set
            {
                _Description = value;
            }
        }

        #endregion

        /// <summary>
        /// Prefers the presentation text. With Present "Main" the result is "Main"; with Present
        /// null or "" and Identifier "E1" it falls back to "E1", and it returns null if Identifier
        /// is also unset.
        /// </summary>
        public override string ToString()
        {
            if (Present != null && Present.Length > 0)
            {
                return Present;
            }
            else
            {
                return this._Identifier;
            }

        }
    }
}
