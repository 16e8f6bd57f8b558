using System.Runtime.InteropServices;

namespace Reports {
    /// <param name="sender">
    /// отправитель
    /// </param>
    /// <param name="e">
    /// параметры события
    /// </param>
    [ComVisible(true)]
    public delegate void ProgressHandler(object sender, IntValueEventArgs e);

    /// <summary>
    /// COM-visible; the titles attribute gives the string codes "0" and "1", which match the
    /// numeric values.
    /// </summary>
    [ComVisible(true)]
    public enum BankruptcyOutcome {
        /// <summary>
        /// прекращено производство по делу.
        /// </summary>
        [global::App.Core2.EnumTitles("0", "Прекращение производства по делу о банкротстве")]
        Terminated = 0,
        /// <summary>
        /// должник признан банкротом, открыто конкурсное производство
        /// </summary>
        [global::App.Core2.EnumTitles("1", "Признание должника банкротом и открытие конкурсного производства")]
        Declared = 1
    }
}
