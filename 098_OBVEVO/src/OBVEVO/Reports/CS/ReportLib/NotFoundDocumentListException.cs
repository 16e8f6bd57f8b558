namespace OBVEVO.Reports.CS.ReportLib 
{
    /// <summary>
    /// Thrown by LoadDocumentList when meta-inf.xml is missing from TplDir.
    /// </summary>
    public class NotFoundDocumentListException : System.ApplicationException 
	{
        /// <summary>
        /// Создает исключение "Список документов не найден"
        /// </summary>
        /// <param name="message">Сообщение</param>
        public NotFoundDocumentListException(string message) : base(message) { }
	}
}
