namespace GARTARO.MoveProcedure.RItoUD.Models
{
    /// <summary>
    /// Kinds of MailOther rows whose attached files are copied (column document_type), numbered as
    /// the program orders its mail kinds: incoming, outgoing, contract, order, other.
    /// </summary>
    enum AttachmentType
    {
        Contract = 2,
        Order = 3,
        Other = 4
    }
}
