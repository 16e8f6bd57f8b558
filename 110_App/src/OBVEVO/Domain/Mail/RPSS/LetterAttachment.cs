/*
 * Pairs a file name with the raw bytes of that file, for attaching to a letter.
 */
namespace OBVEVO.Domain.Mail.RPSS
{
    public class LetterAttachment
    {
        public string FileName { get; set; }
        public byte[] Content { get; set; }
    }
}
