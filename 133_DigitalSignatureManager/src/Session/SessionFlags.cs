/*
 * Process-wide multi-document flag: App sets it at startup, MainViewModel reads it, and changes
 * raise no notification.
 */
namespace Session
{
    internal static class SessionFlags
    {
        private static bool multiDocumentMode;

        public static bool GetMultiDocumentMode()
        {
            return multiDocumentMode;
        }

        public static void SetMultiDocumentMode(bool value)
        {
            multiDocumentMode = value;
        }
    }
}
