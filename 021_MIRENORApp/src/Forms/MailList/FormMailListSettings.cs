/*
 * Holds two options for the mail list form: whether archive changes are allowed (default true) and
 * a starting archive path.
 */
namespace MIRENOR.App.Forms.MailList
{
    internal class FormMailListSettings
    {
        public bool CanChangeArchive { get; set; } = true;
        public string StartArchivePath { get; set; }
    }
}
