namespace GARTARO.Data.CS.ImportBankStatement.Forms
{
    /// <summary>
    /// Класс для представления значений в выпадающих списках
    /// </summary>
    class SelectItem
    {
        public SelectItem() { }

        public SelectItem(string text, object value)
        {
            this.Text = text;
            this.Value = value;
        }

        #region Свойства

        /// <summary>
        /// Показываемый в списке текст
        /// </summary>
        public string Text
        {
            get;
            set;
        }

        /// <summary>
        /// Значение
        /// </summary>
        public object Value
        {
            get;
            set;
        }

        #endregion

        /// <summary>
        /// ComboBox and ListBox show items through ToString, so Text is what the user sees in the
        /// list.
        /// </summary>
        public override string ToString()
        {
            return Text;
        }
    }
}
