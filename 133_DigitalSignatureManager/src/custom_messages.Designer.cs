namespace DigitalSignatureManager {
    /// <summary>
    ///   A strongly-typed resource class for the messages of custom_messages.resx.
    /// </summary>
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0")]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    internal class custom_messages {
        private static global::System.Resources.ResourceManager resourceMan;

        internal static global::System.Resources.ResourceManager ResourceManager {
            get {
                if (object.ReferenceEquals(resourceMan, null)) {
                    resourceMan = new global::System.Resources.ResourceManager("DigitalSignatureManager.custom_messages", typeof(custom_messages).Assembly);
                }
                return resourceMan;
            }
        }

        internal static global::System.Globalization.CultureInfo Culture { get; set; }

        internal static string FileOpenArbitrFlag => ResourceManager.GetString("FileOpenArbitrFlag", Culture);

        internal static string FileOpenDocumentPath => ResourceManager.GetString("FileOpenDocumentPath", Culture);

        internal static string NoCertSelected => ResourceManager.GetString("NoCertSelected", Culture);

        internal static string NoDocSelected => ResourceManager.GetString("NoDocSelected", Culture);

        internal static string DocsHaveLongPaths => ResourceManager.GetString("DocsHaveLongPaths", Culture);

        internal static string DoNotContain => ResourceManager.GetString("DoNotContain", Culture);

        internal static string DocDoesNotContain => ResourceManager.GetString("DocDoesNotContain", Culture);

        internal static string DocsWereSigned => ResourceManager.GetString("DocsWereSigned", Culture);

        internal static string TheyAreLocatedIn => ResourceManager.GetString("TheyAreLocatedIn", Culture);

        internal static string DocWasSigned => ResourceManager.GetString("DocWasSigned", Culture);

        internal static string DocWasSigned2 => ResourceManager.GetString("DocWasSigned2", Culture);

        internal static string DocWasSigned3 => ResourceManager.GetString("DocWasSigned3", Culture);

        internal static string OpenFileFilter => ResourceManager.GetString("OpenFileFilter", Culture);

        internal static string ChooseDocument => ResourceManager.GetString("ChooseDocument", Culture);

        internal static string OpenFolder => ResourceManager.GetString("OpenFolder", Culture);

        internal static string OpenDoc => ResourceManager.GetString("OpenDoc", Culture);
    }
}
