namespace GARTARO.Data.CS.DAO
{
    /// <summary>
    /// The outgoing letters. TypeDocument: the kinds of a court document in MailOut.type_request
    /// (1 to 3 as the document coordinator of the procedure writes them for the housing templates;
    /// a petition is RequestTypeEnum.PetitionToCourt, as the mail-out creator writes it).
    /// </summary>
    public static class MailOutDAO
    {
        public enum TypeDocument
        {
            Неопределено = 0,
            Заявление_ходатайство = 1,
            Жалоба = 2,
            Административный_иск = 3,
            Ходатайство = 32
        }
    }
}
