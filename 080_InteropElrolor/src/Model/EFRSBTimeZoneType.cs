using System.ComponentModel;

namespace Interop.Elrolor.Model
{
    /// <summary> Часовой пояс </summary>
    public enum EFRSBTimeZoneType
    {
        /// <summary>
        /// Each value equals the Moscow offset plus 2. For example, MoscowMinus1 is 1 (offset -1),
        /// Moscow is 2, MoscowPlus3 is 5 and MoscowPlus9 is 11. None has an empty description.
        /// </summary>
        [Description("")]
        None = 0,

        /// <summary>Калининградское время МСК -1</summary>
        [Description("Калининградское время МСК -1")]
        MoscowMinus1 = 1,

        /// <summary>Московское время МСК</summary>
        [Description("Московское время МСК")]
        Moscow = 2,

        /// <summary>Самарское время МСК +1</summary>
        [Description("Самарское время МСК +1")]
        MoscowPlus1 = 3,

        /// <summary>Екатеринбургское время МСК +2</summary>
        [Description("Екатеринбургское время МСК +2")]
        MoscowPlus2 = 4,

        /// <summary>Омское время МСК +3</summary>
        [Description("Омское время МСК +3")]
        MoscowPlus3 = 5,

        /// <summary>Красноярское время МСК +4</summary>
        [Description("Красноярское время МСК +4")]
        MoscowPlus4 = 6,

        /// <summary>Иркутское время МСК +5</summary>
        [Description("Иркутское время МСК +5")]
        MoscowPlus5 = 7,

        /// <summary>Якутское время МСК +6</summary>
        [Description("Якутское время МСК +6")]
        MoscowPlus6 = 8,

        /// <summary>Владивостокское время МСК +7</summary>
        [Description("Владивостокское время МСК +7")]
        MoscowPlus7 = 9,

        /// <summary>Магаданское время МСК +8</summary>
        [Description("Магаданское время МСК +8")]
        MoscowPlus8 = 10,

        /// <summary>Камчатское время МСК +9</summary>
        [Description("Камчатское время МСК +9")]
        MoscowPlus9 = 11,
    }
}
