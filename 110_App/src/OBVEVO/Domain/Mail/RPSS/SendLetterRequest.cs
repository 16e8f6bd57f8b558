/*
 * Bundles letter metadata with a file attachment and a signature attachment. All three are created
 * empty up front, so none starts null.
 */
namespace OBVEVO.Domain.Mail.RPSS
{
    public class SendLetterRequest
    {
        public LetterMetaInfo Data { get; set; } = new LetterMetaInfo();
        public LetterAttachment Attachment { get; set; } = new LetterAttachment();
        public LetterAttachment Sign { get; set; } = new LetterAttachment();
    }
}
