/*
 * Groups a letter's requisites with its From and To contacts; all three start as fresh empty
 * objects, so a new instance has none of them null.
 */
namespace OBVEVO.Domain.Mail.RPSS
{
    public class LetterMetaInfo
    {
        public LetterRequisites Requisites { get; set; } = new LetterRequisites();
        public LetterContact From { get; set; } = new LetterContact();
        public LetterContact To { get; set; } = new LetterContact();
    }

    
}
