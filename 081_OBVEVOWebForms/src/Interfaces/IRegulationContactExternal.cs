namespace OBVEVO.WebForms.Interfaces
{
    /// <summary>
    /// Bridge for looking up regulatory bodies. Lookups filter by debtor, by type, by both, or by
    /// numeric region code. Results and created records return as strings.
    /// </summary>
    public interface IRegulationContactExternal
    {
        /// <summary>
        /// Метод получения списка регулирующих органов, связанных с должником
        /// </summary>
        string GetRegulationContactsByDebtor();

        /// <summary>
        /// Метод получения списка регулирующих органов, связанных с должником
        ///  по заданному типу
        /// </summary>
        /// <param name="koType">Тип КО</param>
        string GetRegulationContactsByDebtorByType(string koType);

        /// <summary>
        /// Метод получения списка регулирующих органов, по типу
        /// </summary>
        string GetRegulationContactsByType(string koType);

        /// <summary>
        /// Метод получения списка регулирующих органов, по региону
        /// </summary>
        string GetRegulationContactsByRegion(int regionCode);

        /// <summary>
        /// Создать запись в таблице регулирующих органов
        /// </summary>
        string CreateRegulationContact(string rContactData, string debtorData);
    }
}
