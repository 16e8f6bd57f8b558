namespace GARTARO.MailMark.Model
{
    /// <summary>
    /// Usage events reported from the dialog's Save.
    /// </summary>
    public enum MarkStatisticSection
    {
        /// <summary>
        /// Never sent by the code shown here.
        /// </summary>
        None = 0,
        /// <summary>
        /// Новый цвет отметки
        /// </summary>
        ChangeColor,
        /// <summary>
        /// Новая отметка
        /// </summary>
        AddNewMark
    }
}
