/*
 * Holds eighteen numbered groups of static data and a nested class of constant Russian labels for
 * the fields of a creditor claim registry. Each group has a Caption string, a Description string
 * and a LayoutTable of three-cell rows, and the three fields of a group share a two-digit suffix
 * from 01 to 18. Every group value comes from a StringTable call made in a static field
 * initializer, and nothing is a literal. Those initializers run once, in textual order, when
 * ClaimRegistryForm is first initialized, so each StringTable call happens then and not on each
 * read. The nested label class shares no state with the groups, and its constants are fixed at
 * compile time.
 */
using App.Resources;
using System;
using System.Windows.Forms;





using System.Data.SqlClient;


using Newtonsoft.Json;

using System.Xml.Serialization;


using System.Security.Cryptography;




using Npgsql;

using System.Web.UI;


using ICSharpCode.SharpZipLib.Zip;

using Microsoft.VisualBasic;

using System.Runtime.InteropServices;


namespace App.Storage
{
	/// <summary>
	/// ComVisible(true) makes this public type visible to COM when the assembly is exported or
	/// registered for interop. It does not change how the static fields below are initialized or
	/// read.
	/// </summary>
	[System.Runtime.InteropServices.ComVisible(true)]
	public class ClaimRegistryForm

	{
		/// <summary>
		/// Every field in the groups is public, static and not readonly. Any code can replace a
		/// value after initialization, and every later reader sees the replacement, because the
		/// StringTable call that produced the first value is never repeated.
		/// </summary>
		public static string Caption01 = StringTable.BCQ();

        /// <summary>
        /// Each Description pairs with the Caption of the same suffix. Both are read from
        /// StringTable once, at type initialization, so a value StringTable would return later is
        /// not reflected here.
        /// </summary>
        public static string Description01 = StringTable.BCq();
        public static Array[] LayoutTable01 = new Array[] { new string[] { StringTable.@and(), StringTable.BCR(), StringTable.BCr() }, new string[] { StringTable.BCS(), StringTable.BCs(), StringTable.BCT() }, new string[] { StringTable.BCt(), StringTable.BCU(), StringTable.BCU() }, new string[] { StringTable.BCu(), StringTable.BCV(), StringTable.BCv() }, new string[] { StringTable.BCW(), StringTable.BCw(), StringTable.BCX() }, new string[] { StringTable.BCx(), StringTable.BCY(), StringTable.BCy() }, new string[] { StringTable.BCZ(), StringTable.Mw(), StringTable.BCz() }, new string[] { StringTable.BcA(), StringTable.Bca(), StringTable.BcB() } };

        public static string Caption02 = StringTable.Bcb();
        public static string Description02 = StringTable.BcC();
        /// <summary>
        /// Eleven rows. The first row ends with BCr() here and in LayoutTable01 and LayoutTable04,
        /// while the first row of every other table ends with Bcm().
        /// </summary>
        public static Array[] LayoutTable02 = new Array[] { new string[] { StringTable.@and(), StringTable.BCR(), StringTable.BCr() }, new string[] { StringTable.BCS(), StringTable.BCs(), StringTable.Bcc() }, new string[] { StringTable.BCt(), StringTable.BCU(), StringTable.BCU() }, new string[] { StringTable.BcD(), StringTable.Bcd(), StringTable.BcE() }, new string[] { StringTable.Bce(), StringTable.BcF(), StringTable.BcF() }, new string[] { StringTable.Bcf(), StringTable.BcG(), StringTable.BcG() }, new string[] { StringTable.Bcg(), StringTable.BcH(), StringTable.BcH() }, new string[] { StringTable.Bch(), StringTable.BcI(), StringTable.Bci() }, new string[] { StringTable.BcJ(), StringTable.Bcj(), StringTable.Bcj() }, new string[] { StringTable.BcK(), StringTable.Bck(), StringTable.Bck() }, new string[] { StringTable.BcA(), StringTable.Bca(), StringTable.BcL() } };

        public static string Caption03 = StringTable.Bcl();
        public static string Description03 = StringTable.BcM();
        /// <summary>
        /// Thirteen rows. The first cell is not unique within a table: BCS() opens rows two, eight
        /// and eleven here, and Bcn() opens rows five and twelve.
        /// </summary>
        public static Array[] LayoutTable03 = new Array[] { new string[] { StringTable.@and(), StringTable.BCR(), StringTable.Bcm() }, new string[] { StringTable.BCS(), StringTable.BCs(), StringTable.BcN() }, new string[] { StringTable.BCt(), StringTable.BCU(), StringTable.BCU() }, new string[] { StringTable.BcD(), StringTable.Bcd(), StringTable.BcE() }, new string[] { StringTable.Bcn(), StringTable.BcG(), StringTable.BcO() }, new string[] { StringTable.Bco(), StringTable.BcI(), StringTable.BcP() }, new string[] { StringTable.Bcp(), StringTable.ao(), StringTable.BcQ() }, new string[] { StringTable.BCS(), StringTable.Bcq(), StringTable.Bcq() }, new string[] { StringTable.Bch(), StringTable.ao(), StringTable.BcR() }, new string[] { StringTable.BcK(), StringTable.ao(), StringTable.Bcr() }, new string[] { StringTable.BCS(), StringTable.BcS(), StringTable.Bcs() }, new string[] { StringTable.Bcn(), StringTable.BcT(), StringTable.Bct() }, new string[] { StringTable.BcA(), StringTable.Bca(), StringTable.BcL() } };

        /// <summary>
        /// Group 04 makes its own Caption and Description calls, although its table repeats
        /// LayoutTable01. Across all eighteen groups, no two Captions share a StringTable method,
        /// and no two Descriptions do.
        /// </summary>
        public static string Caption04 = StringTable.BcU();
        public static string Description04 = StringTable.Bcu();
        /// <summary>
        /// Uses the same calls as LayoutTable01, row for row, but is built as a separate array.
        /// Editing a cell here leaves LayoutTable01 unchanged, so the two must be edited separately
        /// if they are to stay alike.
        /// </summary>
        public static Array[] LayoutTable04 = new Array[] { new string[] { StringTable.@and(), StringTable.BCR(), StringTable.BCr() }, new string[] { StringTable.BCS(), StringTable.BCs(), StringTable.BCT() }, new string[] { StringTable.BCt(), StringTable.BCU(), StringTable.BCU() }, new string[] { StringTable.BCu(), StringTable.BCV(), StringTable.BCv() }, new string[] { StringTable.BCW(), StringTable.BCw(), StringTable.BCX() }, new string[] { StringTable.BCx(), StringTable.BCY(), StringTable.BCy() }, new string[] { StringTable.BCZ(), StringTable.Mw(), StringTable.BCz() }, new string[] { StringTable.BcA(), StringTable.Bca(), StringTable.BcB() } };

        public static string Caption05 = StringTable.BcV();
        public static string Description05 = StringTable.Bcv();
        /// <summary>
        /// Eleven rows, with a middle column identical to LayoutTable02's. The first cells differ
        /// from LayoutTable02 in rows six, seven and nine, and the third cells differ in rows one,
        /// nine and eleven.
        /// </summary>
        public static Array[] LayoutTable05 = new Array[] { new string[] { StringTable.@and(), StringTable.BCR(), StringTable.Bcm() }, new string[] { StringTable.BCS(), StringTable.BCs(), StringTable.Bcc() }, new string[] { StringTable.BCt(), StringTable.BCU(), StringTable.BCU() }, new string[] { StringTable.BcD(), StringTable.Bcd(), StringTable.BcE() }, new string[] { StringTable.Bce(), StringTable.BcF(), StringTable.BcF() }, new string[] { StringTable.Bcn(), StringTable.BcG(), StringTable.BcG() }, new string[] { StringTable.BCS(), StringTable.BcH(), StringTable.BcH() }, new string[] { StringTable.Bch(), StringTable.BcI(), StringTable.Bci() }, new string[] { StringTable.Bcn(), StringTable.Bcj(), StringTable.BcW() }, new string[] { StringTable.BcK(), StringTable.Bck(), StringTable.Bck() }, new string[] { StringTable.BcA(), StringTable.Bca(), StringTable.Bcw() } };

        public static string Caption06 = StringTable.BcX();
        public static string Description06 = StringTable.Bcx();
        /// <summary>
        /// Thirteen rows, with exactly the same calls as LayoutTable10 and LayoutTable18. It
        /// differs from LayoutTable03 only in row five, whose middle cell is ao() instead of BcG().
        /// </summary>
        public static Array[] LayoutTable06 = new Array[] { new string[] { StringTable.@and(), StringTable.BCR(), StringTable.Bcm() }, new string[] { StringTable.BCS(), StringTable.BCs(), StringTable.BcN() }, new string[] { StringTable.BCt(), StringTable.BCU(), StringTable.BCU() }, new string[] { StringTable.BcD(), StringTable.Bcd(), StringTable.BcE() }, new string[] { StringTable.Bcn(), StringTable.ao(), StringTable.BcO() }, new string[] { StringTable.Bco(), StringTable.BcI(), StringTable.BcP() }, new string[] { StringTable.Bcp(), StringTable.ao(), StringTable.BcQ() }, new string[] { StringTable.BCS(), StringTable.Bcq(), StringTable.Bcq() }, new string[] { StringTable.Bch(), StringTable.ao(), StringTable.BcR() }, new string[] { StringTable.BcK(), StringTable.ao(), StringTable.Bcr() }, new string[] { StringTable.BCS(), StringTable.BcS(), StringTable.Bcs() }, new string[] { StringTable.Bcn(), StringTable.BcT(), StringTable.Bct() }, new string[] { StringTable.BcA(), StringTable.Bca(), StringTable.BcL() } };

        public static string Caption07 = StringTable.BcY();
        public static string Description07 = StringTable.Bcy();
        /// <summary>
        /// Ten rows, with the same calls as LayoutTable11 and LayoutTable16. By first cell it
        /// follows LayoutTable01's row order, with an extra BDa() row after the BCW() row and an
        /// extra BDc() row after the BCx() row. Several third cells differ from LayoutTable01, for
        /// example Bcz() in place of BCv().
        /// </summary>
        public static Array[] LayoutTable07 = new Array[] { new string[] { StringTable.@and(), StringTable.BCR(), StringTable.Bcm() }, new string[] { StringTable.BCS(), StringTable.BCs(), StringTable.BcZ() }, new string[] { StringTable.BCt(), StringTable.BCU(), StringTable.BCU() }, new string[] { StringTable.BCu(), StringTable.BCV(), StringTable.Bcz() }, new string[] { StringTable.BCW(), StringTable.BCw(), StringTable.BDA() }, new string[] { StringTable.BDa(), StringTable.BDB(), StringTable.BDb() }, new string[] { StringTable.BCx(), StringTable.BCY(), StringTable.BDC() }, new string[] { StringTable.BDc(), StringTable.BDD(), StringTable.BDd() }, new string[] { StringTable.BCZ(), StringTable.Mw(), StringTable.BCz() }, new string[] { StringTable.BcA(), StringTable.Bca(), StringTable.Bcw() } };

        public static string Caption08 = StringTable.BDE();
        public static string Description08 = StringTable.BDe();
        /// <summary>
        /// Ten rows. Rows one to eight match LayoutTable05 exactly. After that, this table has no
        /// BcK() row, and its Bcj() row ends in Bcj() instead of BcW().
        /// </summary>
        public static Array[] LayoutTable08 = new Array[] { new string[] { StringTable.@and(), StringTable.BCR(), StringTable.Bcm() }, new string[] { StringTable.BCS(), StringTable.BCs(), StringTable.Bcc() }, new string[] { StringTable.BCt(), StringTable.BCU(), StringTable.BCU() }, new string[] { StringTable.BcD(), StringTable.Bcd(), StringTable.BcE() }, new string[] { StringTable.Bce(), StringTable.BcF(), StringTable.BcF() }, new string[] { StringTable.Bcn(), StringTable.BcG(), StringTable.BcG() }, new string[] { StringTable.BCS(), StringTable.BcH(), StringTable.BcH() }, new string[] { StringTable.Bch(), StringTable.BcI(), StringTable.Bci() }, new string[] { StringTable.Bcn(), StringTable.Bcj(), StringTable.Bcj() }, new string[] { StringTable.BcA(), StringTable.Bca(), StringTable.Bcw() } };

        public static string Caption09 = StringTable.BDF();
        public static string Description09 = StringTable.BDf();
        /// <summary>
        /// Ten rows. Rows eight and nine both start with BcK() and differ only in their other two
        /// cells, so the first cell alone does not identify a row.
        /// </summary>
        public static Array[] LayoutTable09 = new Array[] { new string[] { StringTable.@and(), StringTable.BCR(), StringTable.Bcm() }, new string[] { StringTable.BCS(), StringTable.BCs(), StringTable.BDG() }, new string[] { StringTable.BCt(), StringTable.BCU(), StringTable.BCU() }, new string[] { StringTable.BcD(), StringTable.Bcd(), StringTable.BcE() }, new string[] { StringTable.Bcn(), StringTable.BDg(), StringTable.BDH() }, new string[] { StringTable.Bch(), StringTable.BcI(), StringTable.BDh() }, new string[] { StringTable.Bcp(), StringTable.ao(), StringTable.BDI() }, new string[] { StringTable.BcK(), StringTable.BDi(), StringTable.BDi() }, new string[] { StringTable.BcK(), StringTable.BDJ(), StringTable.BDJ() }, new string[] { StringTable.BcA(), StringTable.Bca(), StringTable.Bcw() } };

        public static string Caption10 = StringTable.BDj();
        public static string Description10 = StringTable.BDK();
        /// <summary>
        /// Uses the same calls as LayoutTable06 and LayoutTable18, row for row, each held in its
        /// own array instance.
        /// </summary>
        public static Array[] LayoutTable10 = new Array[] { new string[] { StringTable.@and(), StringTable.BCR(), StringTable.Bcm() }, new string[] { StringTable.BCS(), StringTable.BCs(), StringTable.BcN() }, new string[] { StringTable.BCt(), StringTable.BCU(), StringTable.BCU() }, new string[] { StringTable.BcD(), StringTable.Bcd(), StringTable.BcE() }, new string[] { StringTable.Bcn(), StringTable.ao(), StringTable.BcO() }, new string[] { StringTable.Bco(), StringTable.BcI(), StringTable.BcP() }, new string[] { StringTable.Bcp(), StringTable.ao(), StringTable.BcQ() }, new string[] { StringTable.BCS(), StringTable.Bcq(), StringTable.Bcq() }, new string[] { StringTable.Bch(), StringTable.ao(), StringTable.BcR() }, new string[] { StringTable.BcK(), StringTable.ao(), StringTable.Bcr() }, new string[] { StringTable.BCS(), StringTable.BcS(), StringTable.Bcs() }, new string[] { StringTable.Bcn(), StringTable.BcT(), StringTable.Bct() }, new string[] { StringTable.BcA(), StringTable.Bca(), StringTable.BcL() } };

        public static string Caption11 = StringTable.BDk();
        public static string Description11 = StringTable.BDL();
        /// <summary>
        /// Uses the same calls as LayoutTable07 and LayoutTable16, row for row. Changing one of the
        /// three does not change the others.
        /// </summary>
        public static Array[] LayoutTable11 = new Array[] { new string[] { StringTable.@and(), StringTable.BCR(), StringTable.Bcm() }, new string[] { StringTable.BCS(), StringTable.BCs(), StringTable.BcZ() }, new string[] { StringTable.BCt(), StringTable.BCU(), StringTable.BCU() }, new string[] { StringTable.BCu(), StringTable.BCV(), StringTable.Bcz() }, new string[] { StringTable.BCW(), StringTable.BCw(), StringTable.BDA() }, new string[] { StringTable.BDa(), StringTable.BDB(), StringTable.BDb() }, new string[] { StringTable.BCx(), StringTable.BCY(), StringTable.BDC() }, new string[] { StringTable.BDc(), StringTable.BDD(), StringTable.BDd() }, new string[] { StringTable.BCZ(), StringTable.Mw(), StringTable.BCz() }, new string[] { StringTable.BcA(), StringTable.Bca(), StringTable.Bcw() } };

        public static string Caption12 = StringTable.BDl();
        public static string Description12 = StringTable.BDM();
        /// <summary>
        /// Ten rows. It differs from LayoutTable08 only in the third cells of rows four and five,
        /// which are Bcd() and BDm() here instead of BcE() and BcF().
        /// </summary>
        public static Array[] LayoutTable12 = new Array[] { new string[] { StringTable.@and(), StringTable.BCR(), StringTable.Bcm() }, new string[] { StringTable.BCS(), StringTable.BCs(), StringTable.Bcc() }, new string[] { StringTable.BCt(), StringTable.BCU(), StringTable.BCU() }, new string[] { StringTable.BcD(), StringTable.Bcd(), StringTable.Bcd() }, new string[] { StringTable.Bce(), StringTable.BcF(), StringTable.BDm() }, new string[] { StringTable.Bcn(), StringTable.BcG(), StringTable.BcG() }, new string[] { StringTable.BCS(), StringTable.BcH(), StringTable.BcH() }, new string[] { StringTable.Bch(), StringTable.BcI(), StringTable.Bci() }, new string[] { StringTable.Bcn(), StringTable.Bcj(), StringTable.Bcj() }, new string[] { StringTable.BcA(), StringTable.Bca(), StringTable.Bcw() } };

        public static string Caption13 = StringTable.BDN();
        public static string Description13 = StringTable.BDn();
        /// <summary>
        /// Thirteen rows. It differs from LayoutTable06 only in the third cell of row four, Bcd()
        /// instead of BcE(), and of the last row, Bcw() instead of BcL().
        /// </summary>
        public static Array[] LayoutTable13 = new Array[] { new string[] { StringTable.@and(), StringTable.BCR(), StringTable.Bcm() }, new string[] { StringTable.BCS(), StringTable.BCs(), StringTable.BcN() }, new string[] { StringTable.BCt(), StringTable.BCU(), StringTable.BCU() }, new string[] { StringTable.BcD(), StringTable.Bcd(), StringTable.Bcd() }, new string[] { StringTable.Bcn(), StringTable.ao(), StringTable.BcO() }, new string[] { StringTable.Bco(), StringTable.BcI(), StringTable.BcP() }, new string[] { StringTable.Bcp(), StringTable.ao(), StringTable.BcQ() }, new string[] { StringTable.BCS(), StringTable.Bcq(), StringTable.Bcq() }, new string[] { StringTable.Bch(), StringTable.ao(), StringTable.BcR() }, new string[] { StringTable.BcK(), StringTable.ao(), StringTable.Bcr() }, new string[] { StringTable.BCS(), StringTable.BcS(), StringTable.Bcs() }, new string[] { StringTable.Bcn(), StringTable.BcT(), StringTable.Bct() }, new string[] { StringTable.BcA(), StringTable.Bca(), StringTable.Bcw() } };

        public static string Caption14 = StringTable.BDO();
        public static string Description14 = StringTable.BDo();
        /// <summary>
        /// Eleven rows. Together with LayoutTable15, this is one of only two tables whose third row
        /// does not end in BCU(). BcD() and Bch() each open two rows here.
        /// </summary>
        public static Array[] LayoutTable14 = new Array[] { new string[] { StringTable.@and(), StringTable.BCR(), StringTable.Bcm() }, new string[] { StringTable.BCS(), StringTable.BCs(), StringTable.Bcc() }, new string[] { StringTable.BCt(), StringTable.BCU(), StringTable.BDP() }, new string[] { StringTable.BcD(), StringTable.Bcd(), StringTable.BDp() }, new string[] { StringTable.Bch(), StringTable.BcI(), StringTable.BDQ() }, new string[] { StringTable.BDq(), StringTable.BDR(), StringTable.BDR() }, new string[] { StringTable.BDr(), StringTable.BDS(), StringTable.BDS() }, new string[] { StringTable.BcD(), StringTable.BDs(), StringTable.BDT() }, new string[] { StringTable.Bch(), StringTable.BDt(), StringTable.BDU() }, new string[] { StringTable.Bcn(), StringTable.BcG(), StringTable.BDu() }, new string[] { StringTable.BcA(), StringTable.Bca(), StringTable.Bcw() } };

        public static string Caption15 = StringTable.BDV();
        public static string Description15 = StringTable.BDv();
        /// <summary>
        /// Thirteen rows. It matches LayoutTable03 except in the third cell of row three, BDW(),
        /// and of the last row, Bcw() instead of BcL().
        /// </summary>
        public static Array[] LayoutTable15 = new Array[] { new string[] { StringTable.@and(), StringTable.BCR(), StringTable.Bcm() }, new string[] { StringTable.BCS(), StringTable.BCs(), StringTable.BcN() }, new string[] { StringTable.BCt(), StringTable.BCU(), StringTable.BDW() }, new string[] { StringTable.BcD(), StringTable.Bcd(), StringTable.BcE() }, new string[] { StringTable.Bcn(), StringTable.BcG(), StringTable.BcO() }, new string[] { StringTable.Bco(), StringTable.BcI(), StringTable.BcP() }, new string[] { StringTable.Bcp(), StringTable.ao(), StringTable.BcQ() }, new string[] { StringTable.BCS(), StringTable.Bcq(), StringTable.Bcq() }, new string[] { StringTable.Bch(), StringTable.ao(), StringTable.BcR() }, new string[] { StringTable.BcK(), StringTable.ao(), StringTable.Bcr() }, new string[] { StringTable.BCS(), StringTable.BcS(), StringTable.Bcs() }, new string[] { StringTable.Bcn(), StringTable.BcT(), StringTable.Bct() }, new string[] { StringTable.BcA(), StringTable.Bca(), StringTable.Bcw() } };

        public static string Caption16 = StringTable.BDw();
        public static string Description16 = StringTable.BDX();
        /// <summary>
        /// Uses the same calls as LayoutTable07 and LayoutTable11, row for row, in a separate
        /// array.
        /// </summary>
        public static Array[] LayoutTable16 = new Array[] { new string[] { StringTable.@and(), StringTable.BCR(), StringTable.Bcm() }, new string[] { StringTable.BCS(), StringTable.BCs(), StringTable.BcZ() }, new string[] { StringTable.BCt(), StringTable.BCU(), StringTable.BCU() }, new string[] { StringTable.BCu(), StringTable.BCV(), StringTable.Bcz() }, new string[] { StringTable.BCW(), StringTable.BCw(), StringTable.BDA() }, new string[] { StringTable.BDa(), StringTable.BDB(), StringTable.BDb() }, new string[] { StringTable.BCx(), StringTable.BCY(), StringTable.BDC() }, new string[] { StringTable.BDc(), StringTable.BDD(), StringTable.BDd() }, new string[] { StringTable.BCZ(), StringTable.Mw(), StringTable.BCz() }, new string[] { StringTable.BcA(), StringTable.Bca(), StringTable.Bcw() } };

        public static string Caption17 = StringTable.BDx();
        public static string Description17 = StringTable.BDY();
        /// <summary>
        /// Ten rows. It differs from LayoutTable08 only in the third cell of row five, which is
        /// BDy() here instead of BcF().
        /// </summary>
        public static Array[] LayoutTable17 = new Array[] { new string[] { StringTable.@and(), StringTable.BCR(), StringTable.Bcm() }, new string[] { StringTable.BCS(), StringTable.BCs(), StringTable.Bcc() }, new string[] { StringTable.BCt(), StringTable.BCU(), StringTable.BCU() }, new string[] { StringTable.BcD(), StringTable.Bcd(), StringTable.BcE() }, new string[] { StringTable.Bce(), StringTable.BcF(), StringTable.BDy() }, new string[] { StringTable.Bcn(), StringTable.BcG(), StringTable.BcG() }, new string[] { StringTable.BCS(), StringTable.BcH(), StringTable.BcH() }, new string[] { StringTable.Bch(), StringTable.BcI(), StringTable.Bci() }, new string[] { StringTable.Bcn(), StringTable.Bcj(), StringTable.Bcj() }, new string[] { StringTable.BcA(), StringTable.Bca(), StringTable.Bcw() } };

        public static string Caption18 = StringTable.BDZ();
        public static string Description18 = StringTable.BDz();
        /// <summary>
        /// Uses the same calls as LayoutTable06 and LayoutTable10, row for row. This is the last of
        /// the three identical thirteen-row tables.
        /// </summary>
        public static Array[] LayoutTable18 = new Array[] { new string[] { StringTable.@and(), StringTable.BCR(), StringTable.Bcm() }, new string[] { StringTable.BCS(), StringTable.BCs(), StringTable.BcN() }, new string[] { StringTable.BCt(), StringTable.BCU(), StringTable.BCU() }, new string[] { StringTable.BcD(), StringTable.Bcd(), StringTable.BcE() }, new string[] { StringTable.Bcn(), StringTable.ao(), StringTable.BcO() }, new string[] { StringTable.Bco(), StringTable.BcI(), StringTable.BcP() }, new string[] { StringTable.Bcp(), StringTable.ao(), StringTable.BcQ() }, new string[] { StringTable.BCS(), StringTable.Bcq(), StringTable.Bcq() }, new string[] { StringTable.Bch(), StringTable.ao(), StringTable.BcR() }, new string[] { StringTable.BcK(), StringTable.ao(), StringTable.Bcr() }, new string[] { StringTable.BCS(), StringTable.BcS(), StringTable.Bcs() }, new string[] { StringTable.Bcn(), StringTable.BcT(), StringTable.Bct() }, new string[] { StringTable.BcA(), StringTable.Bca(), StringTable.BcL() } };
		/// <summary>
		/// Holds only const strings, so there is nothing to initialize and no instance is needed.
		/// Const values are copied into each referencing assembly when that assembly is compiled,
		/// so changing a label here reaches other assemblies only after they are rebuilt.
		/// </summary>
		public class ClaimRegistryLabels
		{
			/// <summary>
			/// The values are literal Russian text, including abbreviations such as юрид. and the №
			/// sign. Any edit changes the exact string that every reference receives.
			/// </summary>
			public const string ItemNumber = "Номер пункта";

            public const string CreditorName = "Имя кредитора";

            public const string CreditorMailingAddress = "Адрес кредитора для почтовых уведомлений";

            public const string LegalEntityLocation = "Местонахождение юрид. лица";

            public const string PassportDetails = "Паспортные данные";

            public const string BankDetails = "Банковские реквизиты";

            public const string Director = "Руководитель";

            /// <summary>
            /// CreditorRegistryNumber and ClaimRegistryNumber differ only in the noun after №:
            /// кредитора (creditor) versus требования (claim).
            /// </summary>
            public const string CreditorRegistryNumber = "№ кредитора по реестру";

            public const string ClaimRegistryNumber = "№ требования по реестру";

            public const string ClaimOriginDate = "Дата возникновения требования";

            public const string RegistryEntryDate = "Дата внесения записи в реестр";

            public const string ObligationType = "Вид обязательства";

            public const string ClaimAmountRubles = "Размер требования в рублях";

            public const string ClaimBasisDocument = "Реквизиты документа, являющегося основанием возникновения требования";

            public const string CourtRulingDetails = "Реквизиты определения арбитражного суда о включении требования в реестр";

            /// <summary>
            /// This label refers to part 1 of section 3 of the registry, while
            /// RegistrySectionOneReference below refers to section 1 itself. The similar names
            /// point at different sections.
            /// </summary>
            public const string RegistrySectionOneLink = "Ссылка на часть 1 раздела 3 реестра";

            public const string ChangeNotation = "Отметка о внесении изменений";

            public const string RepaymentDate = "Дата погашения";

            public const string RegistryExclusionDate = "Дата исключения из реестра";

            public const string RegistryExclusionGrounds = "Основания исключения из реестра";

            /// <summary>
            /// The four interest labels describe one interest claim together: its rate, its accrual
            /// period, its registry number and its amount.
            /// </summary>
            public const string InterestRate = "Ставка начисляемого процента";

            public const string InterestPeriod = "Период начисления процентов";

            public const string InterestClaimNumber = "Номер требования по процентам по реестру";

            public const string InterestClaimAmount = "Размер требования по процентам";

            public const string PledgeAgreementDetails = "Реквизиты договора залога";

            public const string RegistrySectionOneReference = "Ссылка на раздел 1 реестра";

            /// <summary>
            /// This is the section 2 counterpart of RegistrySectionOneReference. With
            /// RegistrySectionOneLink, these are the three registry cross-reference labels.
            /// </summary>
            public const string RegistrySectionTwoReference = "Ссылка на раздел 2 реестра";

            /// <summary>
            /// Holds the same text as ChangeNotation, so comparing strings by value cannot tell
            /// which of the two constants produced a label.
            /// </summary>
            public const string ChangeRecordMark = "Отметка о внесении изменений";

        }
	}
}
