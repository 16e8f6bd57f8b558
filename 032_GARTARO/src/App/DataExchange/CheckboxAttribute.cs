using System;

namespace App.DataExchange
{
    /// <summary>
    /// Атрибут для того, чтобы помечать каждый элемент
    /// OtherData(по простому говоря бы использовать Description, но
    /// Произошел Миллиардо-миллиардный конфликт модалей)
    /// </summary>
    internal class CheckboxAttribute : Attribute
    {
        private string _checkboxName;

        public string CheckboxName
        {
            get { return _checkboxName; }
            set { _checkboxName = value; }
        }

        /// <summary>
        /// The name must match a checkbox control name in the UI, because it is the only link
        /// between a flag and its checkbox.
        /// </summary>
        public CheckboxAttribute(string cbName)
        {
            CheckboxName = cbName;
        }
    }
}
