namespace GARTARO.Common.CS
{
    // The grid commands a list control sends to its controller; the lookup controllers (086)
    // match them by string.
    public sealed partial class AppCommands
    {
        public const string ResizeCtrl = "ResizeCtrl";
        public const string RClick = "RClick";
        public const string BDelete = "BDelete";
        public const string BInsert = "BInsert";
        public const string DClick = "DClick";
        public const string BEnter = "BEnter";
    }
}
