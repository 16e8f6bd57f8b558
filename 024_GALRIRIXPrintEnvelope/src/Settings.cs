/*
 * Holds the print-envelope program's user settings in public fields and persists them under a
 * per-user registry key built from the company name, a product name and a fixed suffix. The
 * constructor builds that key path and immediately calls RestoreSettings, which either reads each
 * value with its own fallback or, when the key is absent, assigns first-run values. Horizontal and
 * vertical offsets and the frame flag are kept per envelope size in arrays indexed by the
 * EnvelopeSize integer value. AXEnvOffset, AYEnvOffset and ADrawFrames mirror the entry for the
 * current AEnvelopeSize. SaveSettings first records the current size as the default envelope or
 * notification form, then writes the values back; SaveToWriter dumps similar values as name=value
 * lines.
 */
using System;
using System.IO;
using System.Collections;
using System.Collections.Generic;
using System.Text;
using System.Windows.Forms;
using Microsoft.Win32;
using System.Diagnostics;
using log4net;
using GALRIRIX.PrintEnvelope.CustomBlank;

namespace GALRIRIX.PrintEnvelope
{	
	public class Settings : IStandartBlanksSpecification
	{
        /// <summary>
        /// Shared by every instance; in this class it is used only when reading the product name
        /// from the executable fails.
        /// </summary>
        protected static ILog log = LogManager.GetLogger(typeof(Settings));
        public bool IsRealPrinter;
        /// <summary>
        /// Combined under the roaming ApplicationData folder of the current user; because the field
        /// is static, the setter below changes it for every caller at once.
        /// </summary>
        private static string _directoryLogs = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), @"EvvoTo\AMA");

        public static string DirectoryLogs
        {
            get { return Settings._directoryLogs; }
            set { Settings._directoryLogs = value; }
        }

        /// <summary>
        /// Captured once when the type initializes; the constructor reads it to build the registry
        /// path, so changing CompanyName affects only Settings objects constructed afterwards.
        /// </summary>
        private static string _companyName = Application.CompanyName;

        public static string CompanyName
        {
            get { return Settings._companyName; }
            set { Settings._companyName = value; }
        }

		/// <summary>
		/// Path relative to HKEY_CURRENT_USER with a trailing backslash, shaped like
		/// SOFTWARE\&lt;company&gt;\&lt;product&gt;\1.0\PrintEnvelope\; both RestoreSettings and
		/// SaveSettings open it.
		/// </summary>
		protected string m_sAppRegistryKey;
        /// <summary>
        /// Set to true only by SetFirstRunSettings, i.e. when the registry key was missing at
        /// restore time.
        /// </summary>
        protected bool m_okFirstRun;
        internal int AWindowWidth;
        internal int AWindowHeight;
        internal int AWindowLeft;
        internal int AWindowTop;
        internal bool AWindowMaximized;
        public bool ADrawBigDigits;
        public bool AIgnoreSize;
        public bool AFixSizeA4;
        /// <summary>
        /// The size currently selected; the two fields below keep the last envelope size and the
        /// last notification-form size separately, and FixDefaultsBlanks updates one of them from
        /// this field before each save.
        /// </summary>
        public EnvelopeSize AEnvelopeSize;
        public EnvelopeSize ADefaultEnvelopeSize;
        public EnvelopeSize ADefaultForm119Size;
        /// <summary>
        /// Index of the selected custom blank, or -1 when a built-in size is selected;
        /// ACustomBlankNotificationIndex plays the same role for notification forms.
        /// </summary>
        public int ACustomBlankIndex;
        public int ACustomBlankNotificationIndex;        
        public int ACountBlank;
        internal string AToName;
		internal string AToAddr;
		internal string AToIndex;
		internal string AFromName;
		internal string AFromAddr;
		internal string AFromIndex;		
        /// <summary>
        /// Cache of the frame flag; the ADrawFrames getter refreshes it from arrayADrawFrames on
        /// every read, so the array entry is the real value.
        /// </summary>
        bool _aDrawFrames;
        public float ALogoX;
        public float ALogoY;
        public bool ALogoUseImageSize;
        public float AXEnvOffset;
        public float AYEnvOffset;
        public AlignMode AEnvAligmnentH;
        public AlignMode AEnvAligmnentV;
        public bool ATranspose;
        public bool AEvenOdd;
        public bool AHighlightPage = true;
        public bool AHighlightPrintableArea = true;
        public bool AShowFieldsArea = true;
        public string ALogoFilename = "";
        public float AWidthLogo = 100;
        public float AHeightLogo = 100;
        public AlignMode ALogoAligmnentV = AlignMode.Middle;
        public AlignMode ALogoAligmnentH = AlignMode.Middle;
        public bool ADrawLogo = true;
        public bool ALogoFill = true;
        public bool ALogoKeepProportion = true;
        public bool APageOdd;
        public bool APageEven;
        public bool ADrawFrom;
        public bool APrintSomeEnv = false;
        public bool AAddNumberToNote = false;
        public bool AAddNoteToAddress = true;
        public bool APrintBorder = false;
        public bool APrintReversed = false;        
        public string ADefaultPhone = "";
        public string ADefaultPostOffice = "";
        public string APathStdLbk = "";
        public string APathStdLbkImg = "";
        public float AMarginLeft = 0;
        public float AMarginTop = 0;
        public float AMarginRight = 0;
        public float AMarginBottom = 0;
        /// <summary>
        /// Semicolon-separated blank list read from the "Blanks" registry value; "-" means no
        /// standard blanks and an empty string means the default list, as decoded by ListBlanks.
        /// </summary>
        private string ABlanks;
        private bool _IsRegistryStdLbkPath = true;
        /// <summary>
        /// Lazily created shared instance; the first GetInstance call runs the constructor and so
        /// reads the registry, later calls return the same object. The constructor is public, so
        /// separately constructed instances hold their own copies.
        /// </summary>
        private static Settings m_Instance;
        public static Settings GetInstance()
        {
            if (m_Instance == null)
            {
                m_Instance = new Settings();
            }

            return m_Instance;
        }


        /// <summary>
        /// Both arrays are indexed with Convert.ToInt32 of an EnvelopeSize, which works only while
        /// that integer is below the array length. The offset arrays get two fewer slots than the
        /// enum has values; for example, with 12 enum values they hold 10 entries while
        /// arrayADrawFrames holds 12.
        /// </summary>
        private static int len = Enum.GetValues(typeof(EnvelopeSize)).Length - 2;
        private static int lenFrames = Enum.GetValues(typeof(EnvelopeSize)).Length;
        public float[] arrayAXEnvOffset = new float[len];
        public float[] arrayAYEnvOffset = new float[len];
        public bool[] arrayADrawFrames = new bool[lenFrames];

        /// <summary>
        /// Write-only switch that sets the frame flag for every envelope size at once, plus the
        /// cache.
        /// </summary>
        public bool AllDrawFrames
        {
            set
            {
                for (int i = 0; i < arrayADrawFrames.Length; i++)
                {
                    arrayADrawFrames[i] = value;
                }
                _aDrawFrames = value;
            }
        }
        /// <summary>
        /// Reads and writes the arrayADrawFrames entry of the current AEnvelopeSize, so changing
        /// AEnvelopeSize changes which flag this property exposes.
        /// </summary>
        public bool ADrawFrames
        {
            get
            {
                int i = Convert.ToInt32(AEnvelopeSize);

                _aDrawFrames = arrayADrawFrames[i];

                return _aDrawFrames;
            }
            set
            {
                int i = Convert.ToInt32(AEnvelopeSize);

                arrayADrawFrames[i] = value;
                _aDrawFrames = value;
            }
        }

        /// <summary>
        /// Decodes ABlanks: "-" gives an empty array, an empty string gives the eleven entries "0"
        /// through "10", anything else is split on ';', so "2;5;7" gives {"2","5","7"} and "2;;7"
        /// keeps an empty middle entry.
        /// </summary>
        public string[] ListBlanks
        {
            get
            {
                if (ABlanks == "-")
                    return new string[] { };
                if (ABlanks.Length <= 0)
                    return new string[] { "0", "1", "2", "3", "4", "5", "6", "7", "8", "9", "10" };
                return ABlanks.Split(';');
            }
        }

        public bool IsRegistryStdLbkPath
        {
            get { return _IsRegistryStdLbkPath; }
            set { _IsRegistryStdLbkPath = value; }
        }        
		/// <summary>
		/// Sets the "-" marker so ListBlanks returns no entries. SaveSettings writes no "Blanks"
		/// value, so the marker lasts only in this object.
		/// </summary>
		public void NoStandartBlanks()
		{
			ABlanks = "-";
		}		
		/// <summary>
		/// Copies the six recipient and sender strings into a new Data object; later changes to
		/// these fields do not reach that object.
		/// </summary>
		public Data CreateEnvelopeData()
		{			
			Data data = new Data();
			data.ToName = AToName;
			data.ToAddr = AToAddr;
			data.ToIndex = AToIndex;
			data.FromName = AFromName;
			data.FromAddr = AFromAddr;
			data.FromIndex = AFromIndex;			
			return data;
		}
        /// <summary>
        /// Builds per-size registry names; for example, ("XEnvOffset", EnvelopeC6) gives
        /// "XEnvOffset_EnvelopeC6". An integer that names no enum member gives its digits instead
        /// of a name.
        /// </summary>
        public string concatN_ES(string name, EnvelopeSize ES)
        {
            return string.Format("{0}_{1}", name, ES.ToString());
        }

        /// <summary>
        /// Offsets are stored as integers with a fallback of 0 when the name is missing, so any
        /// fractional part written earlier was already lost at save time.
        /// </summary>
        private void LoadAEnvOffsetForEnvelope(RegistryKey regAppKey, EnvelopeSize ES)
        {
            int i = Convert.ToInt32(ES);

            arrayAXEnvOffset[i] = Convert.ToInt32(regAppKey.GetValue(concatN_ES("XEnvOffset", ES), 0));
            arrayAYEnvOffset[i] = Convert.ToInt32(regAppKey.GetValue(concatN_ES("YEnvOffset", ES), 0));
        }
        /// <summary>
        /// A missing per-size value falls back to true, so sizes never saved show frames.
        /// </summary>
        private void LoadAEnvOffsetForDrawFrames(RegistryKey regAppKey, EnvelopeSize ES)
        {
            int i = Convert.ToInt32(ES);

            arrayADrawFrames[i] = Convert.ToBoolean(regAppKey.GetValue(concatN_ES("DrawFrames", ES), true));
        }
        /// <summary>
        /// Walks the enum from EnvelopeC6 to EnvelopeE65 by incrementing it, which assumes those
        /// members have consecutive integers that fit the offset arrays. Afterwards it copies the
        /// current size's entries into the scalar fields; the ADrawFrames line writes the same
        /// entry back through the setter and refreshes its cache.
        /// </summary>
        private void LoadAEnvOffset(RegistryKey regAppKey)
        {
            for (EnvelopeSize ES = EnvelopeSize.EnvelopeC6; ES <= EnvelopeSize.EnvelopeE65; ES++)  // цикл по всем типам конвертов
            {
                LoadAEnvOffsetForEnvelope(regAppKey, ES);
                LoadAEnvOffsetForDrawFrames(regAppKey, ES);
            }

            int i = Convert.ToInt32(AEnvelopeSize);

            AXEnvOffset = arrayAXEnvOffset[i];
            AYEnvOffset = arrayAYEnvOffset[i];
            ADrawFrames = arrayADrawFrames[i];
        }
        /// <summary>
        /// Updates both the scalars and the current size's array slot in memory only; nothing
        /// reaches the registry until SaveSettings runs.
        /// </summary>
        public void SaveAEnvOffset(float X, float Y)
        {
            AXEnvOffset = X;
            AYEnvOffset = Y;

            int i = Convert.ToInt32(AEnvelopeSize);

            arrayAXEnvOffset[i] = X;
            arrayAYEnvOffset[i] = Y;
        }
        /// <summary>
        /// The setter stores the flag in the entry of the current AEnvelopeSize, and the next step
        /// stores it in the entry for es. When es differs from the current size, both entries
        /// receive showFrames.
        /// </summary>
        public void SaveAEnvDrawFrames(bool showFrames, EnvelopeSize es)
        {
            ADrawFrames = showFrames;

            int i = Convert.ToInt32(es);

            arrayADrawFrames[i] = showFrames;
        }

        /// <summary>
        /// Copies the stored offsets of ES into the scalars without changing AEnvelopeSize.
        /// SaveAEnvOffset and SaveSettings key the scalars by AEnvelopeSize, so they pair with ES
        /// only while AEnvelopeSize equals ES.
        /// </summary>
        public static void DefaultEnvOffset(Settings settings, EnvelopeSize ES)
        {
            int i = Convert.ToInt32(ES);

            settings.AXEnvOffset = settings.arrayAXEnvOffset[i];
            settings.AYEnvOffset = settings.arrayAYEnvOffset[i];
        }
		/// <summary>
		/// Mirrors horizontal alignment: Left and Right swap, and every other mode is returned
		/// unchanged.
		/// </summary>
		public static AlignMode Revert(AlignMode mode)
		{
			switch (mode)
			{
				case AlignMode.Right:
					return AlignMode.Left;
				case AlignMode.Left:
					return AlignMode.Right;
			}
			return mode;
		}
        /// <summary>
        /// The registry is read during construction, so every new Settings reflects the stored
        /// values at that moment. For example, a company "X" and a product "Y" give
        /// SOFTWARE\X\Y\1.0\PrintEnvelope\.
        /// </summary>
        public Settings()
        {
            StringBuilder sb = new StringBuilder();
            sb.Append(@"SOFTWARE\").Append(Settings.CompanyName);
            sb.Append(@"\").Append(GetProductName()).Append(@"\1.0\").Append("PrintEnvelope");
            sb.Append(@"\");
            m_sAppRegistryKey = sb.ToString();

            RestoreSettings();
        }
        /// <summary>
        /// Looks for a fixed executable name relative to the current working directory. If the file
        /// is missing it uses Application.ProductName; otherwise it uses the ProductName from that
        /// file's version resource. Any exception is logged and also falls back to
        /// Application.ProductName.
        /// </summary>
        private string GetProductName()
        {
            try 
            {
                string filename = "AM Assistant.exe";
                if (!File.Exists(filename))
                {
                    return Application.ProductName;
                }
                return FileVersionInfo.GetVersionInfo(filename).ProductName;
            }
            catch (Exception ex)
            {
                log.Error("Ошибка загрузки ProductName из AM Assistant.exe", ex);
                return Application.ProductName;
            }
        }

		/// <summary>
		/// Replacing the path changes where later RestoreSettings and SaveSettings calls read and
		/// write; it does not reload anything by itself.
		/// </summary>
		internal string AppRegistryKey
		{
			get { return m_sAppRegistryKey; }
			set { m_sAppRegistryKey = value; }
        }

        /// <summary>
        /// Records the current selection as the default of its kind. A custom blank goes to the
        /// notification or envelope default depending on Manager.CurrentIsNotify, taking
        /// Manager.CurrentIndex as the index. A size that EnvelopeMetrics.IsForm119 accepts becomes
        /// the notification default with index -1. Any other size becomes the envelope default with
        /// index -1.
        /// </summary>
        private void FixDefaultsBlanks()
        {
            if(AEnvelopeSize==EnvelopeSize.CustomBlank)
            {
                Manager M=Manager.Instance;

                if(M.CurrentIsNotify)
                {
                    ADefaultForm119Size = EnvelopeSize.CustomBlank;
                    ACustomBlankNotificationIndex = M.CurrentIndex;
                }
                else
                {
                    ADefaultEnvelopeSize = EnvelopeSize.CustomBlank;
                    ACustomBlankIndex = M.CurrentIndex;
                }
            }
            else if (EnvelopeMetrics.IsForm119(AEnvelopeSize))
            {
                ADefaultForm119Size = AEnvelopeSize;
                ACustomBlankNotificationIndex = -1;
            }
            else 
            {
                ADefaultEnvelopeSize = AEnvelopeSize;
                ACustomBlankIndex = -1;
            }
        }

		/// <summary>
		/// Must run FixDefaultsBlanks first so the default sizes written below match the current
		/// selection. The key is opened with write access and created when missing. Booleans are
		/// passed as objects, which the registry stores as text such as "True" that
		/// Convert.ToBoolean reads back.
		/// </summary>
		public void SaveSettings()
		{						
            FixDefaultsBlanks();

            RegistryKey regAppKey = null;

			regAppKey = Registry.CurrentUser.OpenSubKey(m_sAppRegistryKey, true);
			if(regAppKey == null)
			{
				regAppKey = Registry.CurrentUser.CreateSubKey(m_sAppRegistryKey);
			}

			regAppKey.SetValue("WindowWidth", AWindowWidth);
			regAppKey.SetValue("WindowHeight", AWindowHeight);
			regAppKey.SetValue("WindowLeft", AWindowLeft);
			regAppKey.SetValue("WindowTop", AWindowTop);
			regAppKey.SetValue("WindowMaximized", AWindowMaximized);
			regAppKey.SetValue("DrawBigDigits", ADrawBigDigits);
            regAppKey.SetValue("IgnoreSize", AIgnoreSize);
            regAppKey.SetValue("FixSizeA4", AFixSizeA4);
            // Enums are stored as integers here, while SaveToWriter writes AEnvelopeSize by name.
            regAppKey.SetValue("EnvelopeSize", Convert.ToInt32(AEnvelopeSize));
            regAppKey.SetValue("CustomBlankIndex", ACustomBlankIndex);
            regAppKey.SetValue("CustomBlankNotificationIndex", ACustomBlankNotificationIndex);
            regAppKey.SetValue("CountBlank", ACountBlank);
            regAppKey.SetValue("DefaultEnvelopeSize", Convert.ToInt32(ADefaultEnvelopeSize));
            regAppKey.SetValue("DefaultForm119Size", Convert.ToInt32(ADefaultForm119Size));
			regAppKey.SetValue("ToName", AToName);
			regAppKey.SetValue("ToAddr", AToAddr);
			regAppKey.SetValue("ToIndex", AToIndex);
			regAppKey.SetValue("FromName", AFromName);
			regAppKey.SetValue("FromAddr", AFromAddr);
			regAppKey.SetValue("FromIndex", AFromIndex);
			// Alignment is stored as a DWORD; RestoreSettingsFromKey casts the returned boxed int
			// straight to AlignMode.
			regAppKey.SetValue("LineUpMode", Convert.ToInt32(AEnvAligmnentH));
			regAppKey.SetValue("LineUpModeVertical", Convert.ToInt32(AEnvAligmnentV));
            regAppKey.SetValue("DrawFrom", ADrawFrom);
            // Only the current size's offsets and frame flag are written; array entries changed in
            // memory for other sizes are not persisted here. Convert.ToInt32 rounds half to even,
            // so an offset of 2.5 is stored as 2 and 3.5 as 4.
            regAppKey.SetValue(concatN_ES("YEnvOffset", AEnvelopeSize), Convert.ToInt32(AYEnvOffset));
            regAppKey.SetValue(concatN_ES("XEnvOffset", AEnvelopeSize), Convert.ToInt32(AXEnvOffset));
            regAppKey.SetValue(concatN_ES("DrawFrames", AEnvelopeSize), ADrawFrames);
            regAppKey.SetValue("HighlightPage", AHighlightPage);
            regAppKey.SetValue("HighlightPrintableArea", AHighlightPrintableArea);
			regAppKey.SetValue("Transpose", ATranspose);
			regAppKey.SetValue("EvenOdd", AEvenOdd);
            regAppKey.SetValue("LogoFilename", ALogoFilename);
            // Logo geometry and margins are floats in memory but are stored as rounded integers.
            regAppKey.SetValue("LogoX", Convert.ToInt32(ALogoX));
            regAppKey.SetValue("LogoY", Convert.ToInt32(ALogoY));
            regAppKey.SetValue("WidthLogo", Convert.ToInt32(AWidthLogo));
            regAppKey.SetValue("HeightLogo", Convert.ToInt32(AHeightLogo));
            regAppKey.SetValue("LogoAligmnentH", Convert.ToInt32(ALogoAligmnentH));
            regAppKey.SetValue("LogoAligmnentV", Convert.ToInt32(ALogoAligmnentV));
            regAppKey.SetValue("DrawLogo", ADrawLogo);
            regAppKey.SetValue("LogoFill", ALogoFill);
            regAppKey.SetValue("LogoUseImageSize", ALogoUseImageSize);
            regAppKey.SetValue("LogoKeepProportion", ALogoKeepProportion);
			regAppKey.SetValue("PageEven", APageEven);
			regAppKey.SetValue("PageOdd", APageOdd);
            regAppKey.SetValue("ShowFieldsArea", AShowFieldsArea);
            regAppKey.SetValue("AddNumberToNote", AAddNumberToNote);
            regAppKey.SetValue("AddNoteToAddress", AAddNoteToAddress);
            regAppKey.SetValue("DefaultPhone", ADefaultPhone);
            regAppKey.SetValue("DefaultPostOffice", ADefaultPostOffice);
            regAppKey.SetValue("PathStdLbk", APathStdLbk);
            regAppKey.SetValue("PathStdLbkImg", APathStdLbkImg);
            regAppKey.SetValue("PrintBorder", APrintBorder);
            regAppKey.SetValue("PrintSomeEnv", APrintSomeEnv);
            regAppKey.SetValue("PrintReversed", APrintReversed);
            regAppKey.SetValue("MarginLeft", Convert.ToInt32(AMarginLeft));
            regAppKey.SetValue("MarginTop", Convert.ToInt32(AMarginTop));
            regAppKey.SetValue("MarginRight", Convert.ToInt32(AMarginRight));
            regAppKey.SetValue("MarginBottom", Convert.ToInt32(AMarginBottom));
        }       
		/// <summary>
		/// Writes one name=value line per setting to the given writer. Some names differ from the
		/// registry ones ("ACustomBlankNotificationIndex" and "ABlanks" instead of
		/// "CustomBlankNotificationIndex" and "Blanks"), and AEnvelopeSize appears by enum name
		/// rather than as a number.
		/// </summary>
		public void SaveToWriter(TextWriter writer)
		{			
			writer.WriteLine(string.Format("{0}={1}", "WindowWidth", AWindowWidth));
			writer.WriteLine(string.Format("{0}={1}", "WindowHeight", AWindowHeight));
			writer.WriteLine(string.Format("{0}={1}", "WindowLeft", AWindowLeft));
			writer.WriteLine(string.Format("{0}={1}", "WindowTop", AWindowTop));
			writer.WriteLine(string.Format("{0}={1}", "WindowMaximized", AWindowMaximized));
			writer.WriteLine(string.Format("{0}={1}", "DrawBigDigits", ADrawBigDigits));
			writer.WriteLine(string.Format("{0}={1}", "IgnoreSize", AIgnoreSize));
            writer.WriteLine(string.Format("{0}={1}", "FixSizeA4", AFixSizeA4));
            writer.WriteLine(string.Format("{0}={1}", "EnvelopeSize", AEnvelopeSize));
            writer.WriteLine(string.Format("{0}={1}", "CustomBlankIndex", ACustomBlankIndex));
            writer.WriteLine(string.Format("{0}={1}", "ACustomBlankNotificationIndex", ACustomBlankNotificationIndex));
            writer.WriteLine(string.Format("{0}={1}", "CountBlank", ACountBlank));
			writer.WriteLine(string.Format("{0}={1}", "ToName", AToName));
			writer.WriteLine(string.Format("{0}={1}", "ToAddr", AToAddr));
			writer.WriteLine(string.Format("{0}={1}", "ToIndex", AToIndex));
			writer.WriteLine(string.Format("{0}={1}", "FromName", AFromName));
			writer.WriteLine(string.Format("{0}={1}", "FromAddr", AFromAddr));
			writer.WriteLine(string.Format("{0}={1}", "FromIndex", AFromIndex));
			writer.WriteLine(string.Format("{0}={1}", "LineUpMode", Convert.ToInt32(AEnvAligmnentH)));
			writer.WriteLine(string.Format("{0}={1}", "LineUpModeVertical", Convert.ToInt32(AEnvAligmnentV)));
            writer.WriteLine(string.Format("{0}={1}", "DrawFrom", ADrawFrom));            
            // Per-size names are built from the current AEnvelopeSize, as in SaveSettings, so only
            // that size's offsets appear.
            writer.WriteLine(string.Format("{0}={1}", concatN_ES("YEnvOffset", AEnvelopeSize), Convert.ToInt32(AYEnvOffset)));
            writer.WriteLine(string.Format("{0}={1}", concatN_ES("XEnvOffset", AEnvelopeSize), Convert.ToInt32(AXEnvOffset)));
            writer.WriteLine(string.Format("{0}={1}", concatN_ES("DrawFrames", AEnvelopeSize), ADrawFrames));
            writer.WriteLine(string.Format("{0}={1}", "HighlightPage", AHighlightPage));
            writer.WriteLine(string.Format("{0}={1}", "HighlightPrintableArea", AHighlightPrintableArea));
            writer.WriteLine(string.Format("{0}={1}", "EvenOdd", AEvenOdd));
            writer.WriteLine(string.Format("{0}={1}", "Transpose", ATranspose));
            writer.WriteLine(string.Format("{0}={1}", "LogoFilename", ALogoFilename));
            writer.WriteLine(string.Format("{0}={1}", "LogoX", Convert.ToInt32(ALogoX)));
            writer.WriteLine(string.Format("{0}={1}", "LogoY", Convert.ToInt32(ALogoY)));
            writer.WriteLine(string.Format("{0}={1}", "WidthLogo", Convert.ToInt32(AWidthLogo)));
            writer.WriteLine(string.Format("{0}={1}", "HeightLogo", Convert.ToInt32(AHeightLogo)));
            writer.WriteLine(string.Format("{0}={1}", "LogoAligmnentH", Convert.ToInt32(ALogoAligmnentH)));
            writer.WriteLine(string.Format("{0}={1}", "LogoAligmnentV", Convert.ToInt32(ALogoAligmnentV)));
            writer.WriteLine(string.Format("{0}={1}", "DrawLogo", ADrawLogo));
            writer.WriteLine(string.Format("{0}={1}", "LogoFill", ALogoFill));
            writer.WriteLine(string.Format("{0}={1}", "LogoUseImageSize", ALogoUseImageSize));
            writer.WriteLine(string.Format("{0}={1}", "LogoKeepProportion", ALogoKeepProportion));
            writer.WriteLine(string.Format("{0}={1}", "PageEven", APageEven));
            writer.WriteLine(string.Format("{0}={1}", "PageOdd", APageOdd));
            writer.WriteLine(string.Format("{0}={1}", "AddNumberToNote", AAddNumberToNote));
            writer.WriteLine(string.Format("{0}={1}", "AddNoteToAddress", AAddNoteToAddress));
            writer.WriteLine(string.Format("{0}={1}", "DefaultPhone", ADefaultPhone));
            writer.WriteLine(string.Format("{0}={1}", "DefaultPostOffice", ADefaultPostOffice));
            writer.WriteLine(string.Format("{0}={1}", "PathStdLbk", APathStdLbk));
            writer.WriteLine(string.Format("{0}={1}", "PathStdLbkImg", APathStdLbkImg));
            writer.WriteLine(string.Format("{0}={1}", "ABlanks", ABlanks));
            writer.WriteLine(string.Format("{0}={1}", "PrintBorder", APrintBorder));
            writer.WriteLine(string.Format("{0}={1}", "PrintSomeEnv", APrintSomeEnv));
            writer.WriteLine(string.Format("{0}={1}", "PrintReversed", APrintReversed));
            writer.WriteLine(string.Format("{0}={1}", "MarginLeft", Convert.ToInt32(AMarginLeft)));
            writer.WriteLine(string.Format("{0}={1}", "MarginTop", Convert.ToInt32(AMarginTop)));
            writer.WriteLine(string.Format("{0}={1}", "MarginRight", Convert.ToInt32(AMarginRight)));
            writer.WriteLine(string.Format("{0}={1}", "MarginBottom", Convert.ToInt32(AMarginBottom)));
        }
        
        /// <summary>
        /// Clamps the restored size into the offset arrays' range before anything indexes them: a
        /// negative value becomes EnvelopeC6, and with 10 offset slots a stored 15 becomes 9.
        /// </summary>
        private void NormalizeAEnvelopeSize()
        {
            if (0 > (int)AEnvelopeSize)
                AEnvelopeSize = EnvelopeSize.EnvelopeC6;

            if ((int)AEnvelopeSize >= arrayAYEnvOffset.Length)
                AEnvelopeSize = (EnvelopeSize)(arrayAYEnvOffset.Length - 1);
        }

        /// <summary>
        /// Each read supplies its own fallback for a missing value, and these are not all the same
        /// as in SetFirstRunSettings; for example, horizontal alignment falls back to Middle here
        /// but is Left on first run. A stored value that Convert cannot parse throws, and the
        /// exception leaves this method.
        /// </summary>
        private void RestoreSettingsFromKey(RegistryKey regAppKey)
        {
            AWindowWidth = Convert.ToInt32(regAppKey.GetValue("WindowWidth", 800));
            AWindowHeight = Convert.ToInt32(regAppKey.GetValue("WindowHeight", 600));
            AWindowLeft = Convert.ToInt32(regAppKey.GetValue("WindowLeft", 0));
            AWindowTop = Convert.ToInt32(regAppKey.GetValue("WindowTop", 0));
            AWindowMaximized = Convert.ToBoolean(regAppKey.GetValue("WindowMaximized", false));
            // At this point AEnvelopeSize still holds its previous value (the enum's zero value
            // during construction), so this unsuffixed flag lands in that size's entry.
            // LoadAEnvOffset below then overwrites the entries from EnvelopeC6 to EnvelopeE65.
            ADrawFrames = Convert.ToBoolean(regAppKey.GetValue("DrawFrames", true));
            ADrawBigDigits = Convert.ToBoolean(regAppKey.GetValue("DrawBigDigits", true));
            AIgnoreSize = Convert.ToBoolean(regAppKey.GetValue("IgnoreSize", false));
            AFixSizeA4 = Convert.ToBoolean(regAppKey.GetValue("FixSizeA4", false));
            // Falls back to EnvelopeE65; normalization must follow immediately because later steps
            // index arrays with this value.
            AEnvelopeSize = (EnvelopeSize)Convert.ToInt32(regAppKey.GetValue("EnvelopeSize", (int)EnvelopeSize.EnvelopeE65));
            NormalizeAEnvelopeSize();
            ACustomBlankIndex = Convert.ToInt32(regAppKey.GetValue("CustomBlankIndex", -1));
            ACustomBlankNotificationIndex = Convert.ToInt32(regAppKey.GetValue("CustomBlankNotificationIndex", -1));
            ACountBlank = Convert.ToInt32(regAppKey.GetValue("CountBlank", 0));
            ADefaultEnvelopeSize = (EnvelopeSize)Convert.ToInt32(regAppKey.GetValue("DefaultEnvelopeSize",
                                        (int)EnvelopeSize.EnvelopeE65));
            ADefaultForm119Size = (EnvelopeSize)Convert.ToInt32(regAppKey.GetValue("DefaultForm119Size",
                                        (int)EnvelopeSize.Form119_new));
            AToName = Convert.ToString(regAppKey.GetValue("ToName", ""));
            AToAddr = Convert.ToString(regAppKey.GetValue("ToAddr", ""));
            AToIndex = Convert.ToString(regAppKey.GetValue("ToIndex", ""));
            AFromName = Convert.ToString(regAppKey.GetValue("FromName", ""));
            AFromAddr = Convert.ToString(regAppKey.GetValue("FromAddr", ""));
            AFromIndex = Convert.ToString(regAppKey.GetValue("FromIndex", ""));
            // A direct cast rather than Convert: a stored DWORD unboxes to AlignMode, while the
            // fallback is already an AlignMode.
            AEnvAligmnentH = (AlignMode)regAppKey.GetValue("LineUpMode", AlignMode.Middle);
            AEnvAligmnentV = (AlignMode)regAppKey.GetValue("LineUpModeVertical", AlignMode.Left);
            ADrawFrom = Convert.ToBoolean(regAppKey.GetValue("DrawFrom", true));            
            AEvenOdd = Convert.ToBoolean(regAppKey.GetValue("EvenOdd", false));
            // Must run after NormalizeAEnvelopeSize, since it copies the entries at the current
            // size's index into the scalars.
            LoadAEnvOffset(regAppKey);
            AHighlightPage = Convert.ToBoolean(regAppKey.GetValue("HighlightPage", true));
            AHighlightPrintableArea = Convert.ToBoolean(regAppKey.GetValue("HighlightPrintableArea", true));
            ATranspose = Convert.ToBoolean(regAppKey.GetValue("Transpose", false));
            ALogoFilename = Convert.ToString(regAppKey.GetValue("LogoFilename", ""));
            ALogoX = Convert.ToInt32(regAppKey.GetValue("LogoX", 0));
            ALogoY = Convert.ToInt32(regAppKey.GetValue("LogoY", 0));
            AWidthLogo = Convert.ToInt32(regAppKey.GetValue("WidthLogo", 0));
            AHeightLogo = Convert.ToInt32(regAppKey.GetValue("HeightLogo", 0));
            ALogoAligmnentH = (AlignMode)regAppKey.GetValue("LogoAligmnentH", AlignMode.Left);
            ALogoAligmnentV = (AlignMode)regAppKey.GetValue("LogoAligmnentV", AlignMode.Left);
            ADrawLogo = Convert.ToBoolean(regAppKey.GetValue("DrawLogo", true));
            ALogoFill = Convert.ToBoolean(regAppKey.GetValue("LogoFill", true));
            ALogoUseImageSize = Convert.ToBoolean(regAppKey.GetValue("LogoUseImageSize", false));
            ALogoKeepProportion = Convert.ToBoolean(regAppKey.GetValue("LogoKeepProportion", true));
            APageEven = Convert.ToBoolean(regAppKey.GetValue("PageEven", true));
            APageOdd = Convert.ToBoolean(regAppKey.GetValue("PageOdd", true));
            AShowFieldsArea = Convert.ToBoolean(regAppKey.GetValue("ShowFieldsArea", true));
            AAddNumberToNote = Convert.ToBoolean(regAppKey.GetValue("AddNumberToNote", false));
            AAddNoteToAddress = Convert.ToBoolean(regAppKey.GetValue("AddNoteToAddress", true));
            ADefaultPhone = Convert.ToString(regAppKey.GetValue("DefaultPhone", ""));
            ADefaultPostOffice = Convert.ToString(regAppKey.GetValue("DefaultPostOffice", ""));
            APrintBorder = Convert.ToBoolean(regAppKey.GetValue("PrintBorder", false));
            APrintSomeEnv = Convert.ToBoolean(regAppKey.GetValue("PrintSomeEnv", false));
            APrintReversed = Convert.ToBoolean(regAppKey.GetValue("PrintReversed", false));
            AMarginLeft = Convert.ToInt32(regAppKey.GetValue("MarginLeft", 0));
            AMarginTop = Convert.ToInt32(regAppKey.GetValue("MarginTop", 0));
            AMarginRight = Convert.ToInt32(regAppKey.GetValue("MarginRight", 0));
            AMarginBottom = Convert.ToInt32(regAppKey.GetValue("MarginBottom", 0));            
            // During construction the flag still holds its initializer true, so this branch is
            // skipped only when RestoreSettings is called again after IsRegistryStdLbkPath was
            // cleared; the three fields then keep their current values.
            if (IsRegistryStdLbkPath)
            {
                APathStdLbk = Convert.ToString(regAppKey.GetValue("PathStdLbk", ""));
                APathStdLbkImg = Convert.ToString(regAppKey.GetValue("PathStdLbkImg", ""));
                ABlanks = Convert.ToString(regAppKey.GetValue("Blanks", ""));
            }
		}
		
		/// <summary>
		/// Opens the key read-only. A missing key means first run and gets in-memory defaults
		/// without writing anything. Otherwise the finally block closes the key even when a
		/// conversion throws.
		/// </summary>
		internal void RestoreSettings()
		{
			RegistryKey regAppKey = Registry.CurrentUser.OpenSubKey(m_sAppRegistryKey, false);
			if(regAppKey == null)
			{ 								
			    SetFirstRunSettings();			
				return;
			}
			
			try
			{
				RestoreSettingsFromKey(regAppKey);
			}
			finally
			{
				regAppKey.Close();
			}			
		}		
		
		/// <summary>
		/// Assigns values in memory only; the registry key is created later by SaveSettings.
		/// </summary>
		protected void SetFirstRunSettings()
		{
			m_okFirstRun = true;

			AWindowWidth = 800;
			AWindowHeight = 600;
			AWindowLeft = 0;
			AWindowTop = 0;
            AWindowMaximized = false;
            // AEnvelopeSize is assigned only further down, so this sets the frame flag of the
            // previous size's entry; during construction that is the enum's zero value, and the
            // other entries stay false from array initialization.
            ADrawFrames = true;
            ADrawBigDigits = true;
            ADrawFrom = true;
            AEnvelopeSize = EnvelopeSize.EnvelopeE65;
            ADefaultEnvelopeSize = EnvelopeSize.EnvelopeE65;
            ADefaultForm119Size = EnvelopeSize.Form119_new;
            ACustomBlankIndex = -1;
            ACustomBlankNotificationIndex = -1;
            ACountBlank = 0;
            AIgnoreSize = false;
            AFixSizeA4 = false;
            AToName = "";
            AToAddr = "";
            AToIndex = "";
            AFromName = "";
            AFromAddr = "";
            AFromIndex = "";
            AEnvAligmnentH = AlignMode.Left;
            AEnvAligmnentV = AlignMode.Left;            
            ALogoAligmnentH = AlignMode.Left;
            ALogoAligmnentV = AlignMode.Left;
            AWidthLogo = 0;
            AHeightLogo = 0;
            ALogoX = 0;
            ALogoY = 0;
            ADrawLogo = false;
            ALogoFilename = "";
            // The offset arrays are left at their zero-initialized values, matching these scalars.
            AXEnvOffset = 0;
            AYEnvOffset = 0;
			APageEven = true;
			APageOdd = true;
            AAddNumberToNote = false;
            AAddNoteToAddress = true;
            ADefaultPostOffice = "";
            ADefaultPhone = "";
            APathStdLbk = "";
            APathStdLbkImg = "";
            // An empty list makes ListBlanks return the default entries "0" through "10".
            ABlanks = "";
		}

        /// <summary>
        /// Takes the first non-notification spec whose name matches exactly (case-sensitive), sets
        /// it as the default envelope and custom index, and returns true. It does not change
        /// AEnvelopeSize. Returns false when nothing matches.
        /// </summary>
        public bool SetCurrentEnvelopeByName(string name)
        {
            IList L = EnvelopeSpec.GetStandartEnvelopeParams();
            foreach(EnvelopeSpec spec in L)
            {
                if(!spec.isNotify)
                {
                   if(spec.Name==name)
                   {
                       ADefaultEnvelopeSize=spec.Type;
                       ACustomBlankIndex = spec.iCustomBlank;
                       return true;
                   }
                }
            }
            return false;
        }

        public bool SetCurrentNotifyByName(string name)
        {
            // Asks Manager to load its internal blanks before the list is read; the envelope
            // lookup above does not make this call.
            Manager.Instance.SafeLoadInternalContainerBlanks();

            IList L = EnvelopeSpec.GetStandartEnvelopeParams();
            foreach (EnvelopeSpec spec in L)
            {
                if (spec.isNotify)
                {
                    if (spec.Name == name)
                    {
                        // Only the notification defaults change; envelope defaults and
                        // AEnvelopeSize are left alone.
                        ADefaultForm119Size = spec.Type;
                        ACustomBlankNotificationIndex = spec.iCustomBlank;
                        return true;
                    }
                }
            }
            return false;
        }

        /// <summary>
        /// Same exact, case-sensitive match as SetCurrentEnvelopeByName, but it changes no state
        /// and makes no load call first.
        /// </summary>
        public bool ValidEnvelopeName(string name)
        {
            IList L = EnvelopeSpec.GetStandartEnvelopeParams();
            foreach (EnvelopeSpec spec in L)
            {
                if (!spec.isNotify)
                {
                    if (spec.Name == name)
                    {
                         return true;
                    }
                }
            }
            return false;
        }

        /// <summary>
        /// Notification counterpart of ValidEnvelopeName, with no state change and no load call.
        /// </summary>
        public bool ValidNotifyName(string name)
        {
            IList L = EnvelopeSpec.GetStandartEnvelopeParams();
            foreach (EnvelopeSpec spec in L)
            {
                if (spec.isNotify)
                {
                    if (spec.Name == name)
                    {
                        return true;
                    }
                }
            }
            return false;
        }

        #region Реализация интерфейса IStandartBlanksSpecification

        /// <summary>
        /// Returns the source list directly, without the load call the other members of this
        /// interface make.
        /// </summary>
        public IList StandardBlankSpecs
        {
            get { return EnvelopeSpec.GetStandartEnvelopeParams(); }
        }

        /// <summary>
        /// Takes the last entry's iCustomBlank plus one, not the maximum: a list ending with index
        /// 7 gives 8 even if an earlier entry holds a larger index. A null or empty list gives 0.
        /// </summary>
        public int FirstCustomBlankIndex
        {
            get
            {
                Manager.Instance.SafeLoadInternalContainerBlanks();
                IList L = EnvelopeSpec.GetStandartEnvelopeParams();
                if (L == null || L.Count == 0) return 0;
                return ((EnvelopeSpec)L[L.Count-1]).iCustomBlank + 1;
            }
        }

        /// <summary>
        /// Builds a new ArrayList on each call, keeping the source order, so changes to the result
        /// do not affect the underlying list.
        /// </summary>
        public IList StandardEnvelopeBlankSpecs
        {
            get
            {
                Manager.Instance.SafeLoadInternalContainerBlanks();
                
                ArrayList N=new ArrayList();
                IList L = EnvelopeSpec.GetStandartEnvelopeParams();

                foreach(EnvelopeSpec spec in L)
                {
                    if(!spec.isNotify)
                    {
                        N.Add(spec);
                    }
                }
                return N;
            }
        }

        /// <summary>
        /// Same filtering as StandardEnvelopeBlankSpecs but keeps only notification specs, again in
        /// a fresh list.
        /// </summary>
        public IList StandardNotifyBlankSpecs
        {
            get
            {
                Manager.Instance.SafeLoadInternalContainerBlanks();

                ArrayList N = new ArrayList();
                IList L = EnvelopeSpec.GetStandartEnvelopeParams();

                foreach (EnvelopeSpec spec in L)
                {
                    if (spec.isNotify)
                    {
                        N.Add(spec);
                    }
                }
                return N;
            }
        }


        #endregion
    }
}
