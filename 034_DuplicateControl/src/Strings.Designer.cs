namespace DuplicateControl {
    /// <summary>
    ///   A strongly-typed resource class for the texts of Strings.resx.
    /// </summary>
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0")]
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    internal class Strings {
        private static global::System.Resources.ResourceManager resourceMan;

        internal static global::System.Resources.ResourceManager ResourceManager =>
            resourceMan ?? (resourceMan = new global::System.Resources.ResourceManager("DuplicateControl.Strings", typeof(Strings).Assembly));

        internal static global::System.Globalization.CultureInfo Culture { get; set; }

        internal static string Page_Result_ErrorMerge => ResourceManager.GetString("Page_Result_ErrorMerge", Culture);

        internal static string Page_Result_ErrorMain => ResourceManager.GetString("Page_Result_ErrorMain", Culture);

        internal static string Page_Result_EmpryTerm => ResourceManager.GetString("Page_Result_EmpryTerm", Culture);

        internal static string Page_Merge_Navigate_Key => ResourceManager.GetString("Page_Merge_Navigate_Key", Culture);

        internal static string MessageBox_NotConnectDatabase => ResourceManager.GetString("MessageBox_NotConnectDatabase", Culture);

        internal static string DuplicateControlDbPath => ResourceManager.GetString("DuplicateControlDbPath", Culture);
    }
}
