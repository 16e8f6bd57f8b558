/*
 * Keeps the loaded custom blanks, the selected blank and per-blank envelope metrics, and draws a
 * selected page's background and field text onto an IPrinter. Blanks are read from XML files in a
 * folder, and setting Blanks rebuilds Metrics so that both arrays share the same indexes. Drawing
 * runs from Draw, through a name-to-value table chosen by the blank's type, to DrawField, which
 * wraps text with TextWrapper and places each line, and to DrawLineFrame for preview outlines.
 * DrawBackground and Draw pick their blank from the passed array by CurrentIndex, so a valid index
 * must be set before calling them.
 */
using System;
using System.IO;
using System.Collections;
using System.Drawing;
using System.Collections.Generic;
using System.Xml.Serialization;



namespace GALRIRIX.PrintEnvelope.CustomBlank
{
    public class Manager
    {
        protected static log4net.ILog log = log4net.LogManager.GetLogger(typeof(Manager));
        
        #region Fields
        /// <summary>
        /// Created lazily by Instance. The public constructor still allows separate instances, and
        /// these do not share its state.
        /// </summary>
        private static Manager _Instance = null;
        /// <summary>
        /// Null until the first load. After that it is not reloaded, even if the load returned an
        /// empty array.
        /// </summary>
        private ICustomBlank[] _InternalContainerBlanks;        
        private string _ImgPath;
        /// <summary>
        /// Never null, because the Blanks setter replaces null with an empty array.
        /// </summary>
        private ICustomBlank[] _Blanks = new ICustomBlank[0];
        /// <summary>
        /// -1 means no blank is selected. The setter does no range check, so readers must check the
        /// value themselves.
        /// </summary>
        private int _CurrentIndex = -1;
        /// <summary>
        /// Entry i describes the envelope of blank i. It is rebuilt every time Blanks is set.
        /// </summary>
        private EnvelopeMetrics[] _Metrics = new EnvelopeMetrics[0];        
        private WrapType _Wrap;
        /// <summary>
        /// When non-null, this overrides _ImgPath in the ImgPath getter.
        /// </summary>
        public string StdImgPath = null;
        private WrapType wrapTypeAddress;

        #endregion
        
        #region Public Method
        public Manager() {
            _ImgPath = string.Empty;
        }
        /// <summary>
        /// Creates the shared instance on first read and returns that same object afterwards.
        /// </summary>
        public static Manager Instance
        {
            get {
                if (_Instance == null) {
                    _Instance = new Manager();
                }
                return _Instance;
            }
        }
        #endregion

        #region ExtContainerBlanks
        /// <summary>
        /// Reads both folders from Settings and also installs the result as the current Blanks,
        /// which rebuilds Metrics.
        /// </summary>
        internal void LoadInternalContainerBlanks()
        {
            Settings settings = Settings.GetInstance();
            _InternalContainerBlanks = LoadCustomBlank (settings.APathStdLbk, settings.APathStdLbkImg);
            Blanks = _InternalContainerBlanks;
        }
        
        /// <summary>
        /// Loads only while nothing has been loaded yet; later calls leave both the loaded set and
        /// Blanks untouched.
        /// </summary>
        internal void SafeLoadInternalContainerBlanks() {
            if (_InternalContainerBlanks == null) {
                LoadInternalContainerBlanks();
            }
        }
        
        /// <summary>
        /// The first read has a side effect: it replaces Blanks with the internal set.
        /// </summary>
        public ICustomBlank[] InternalContainerBlanks {
            get {
                SafeLoadInternalContainerBlanks();
                return _InternalContainerBlanks;
            }
        }
        #endregion

        #region Code
        
        public ICustomBlank[] Blanks {
            get { return _Blanks; }
            set {
                // Null becomes an empty array so that Length checks elsewhere never meet null. The
                // metrics are recomputed in the same step.
                _Blanks = (value == null) ? new ICustomBlank[0] : value;
                _Metrics = BuildMetrics(_Blanks);
            }
        }

        

        public int CurrentIndex {
            get { return _CurrentIndex; }
            set {
                _CurrentIndex = value;
            }
        }

        public string CurrentName {
            get {
                // Guards against both -1 and an index past the end, and returns an empty string in
                // either case.
                if (_Blanks.Length > CurrentIndex && CurrentIndex != -1) {
                    return _Blanks[CurrentIndex].Name;
                }
                return string.Empty;
            }
        }

        /// <summary>
        /// True only when the selected blank exists and has exactly two pages. An empty list or an
        /// invalid index gives false.
        /// </summary>
        public bool CurrentIsForm119 {
            get {
                return (this._Blanks.Length > 0
                    && _CurrentIndex >= 0
                    && _CurrentIndex < _Blanks.Length
                    && _Blanks[_CurrentIndex].Pages.Count == 2);
            }
        }

        public ICustomBlank CurrentBlank {
            get {
                // Indexes with no range check, so a CurrentIndex of -1 or past the end throws
                // IndexOutOfRangeException.
                return this._Blanks[this._CurrentIndex];
            }
        }
        
        /// <summary>
        /// Uses the same range guards as CurrentIsForm119, but compares the blank type with Letter;
        /// CurrentIsNotify below does the same with Notify.
        /// </summary>
        public bool CurrentIsLetter {
            get {
                return this._Blanks.Length > 0
                    && _CurrentIndex >= 0
                    && _CurrentIndex < _Blanks.Length
                    && _Blanks[_CurrentIndex].TypeBlank == ETypeBlank.Letter;
            }
        }

        public bool CurrentIsNotify {
            get {
                return this._Blanks.Length > 0
                    && _CurrentIndex >= 0
                    && _CurrentIndex < _Blanks.Length
                    && _Blanks[_CurrentIndex].TypeBlank == ETypeBlank.Notify;
            }
        }
        
        public EnvelopeMetrics[] Metrics {
            get { return _Metrics; }
        }
        
        public string ImgPath {
            // A non-null StdImgPath wins. The setter changes only _ImgPath, so assigning it has no
            // visible effect while StdImgPath is set.
            get { return StdImgPath == null ? _ImgPath : StdImgPath; }
            set { _ImgPath = value; }
        }
        
        public WrapType WrapType {
            get { return _Wrap; }
            set { _Wrap = value; }
        }

        public WrapType WrapTypeAddress
        {
            get { return wrapTypeAddress; }
            set { wrapTypeAddress = value; }
        }

        /// <summary>
        /// Builds one metrics object per blank. Each is either cloned from the first standard
        /// envelope big enough to hold the blank or built from fixed defaults.
        /// </summary>
        private EnvelopeMetrics[] BuildMetrics(ICustomBlank[] blanks) {
            EnvelopeMetrics[] metrics = new EnvelopeMetrics[blanks.Length];
            for (int i = 0; i < metrics.Length; i++) {
                ICustomBlank blank = blanks[i];
                int w = blank.Width;
                int h = blank.Height;
                // Converts millimetres to hundredths of an inch and passes the height as the paper
                // width and the width as the paper height. For example, a blank 220 mm wide and
                // 110 mm high gives paper width 433 and height 866, truncated by the int casts.
                System.Drawing.Printing.PaperSize size = new System.Drawing.Printing.PaperSize(blank.Name, (int)(h / 25.4 * 100), (int)(w / 25.4 * 100));
                //Подбираем подходящий шаблон				
                EnvelopeMetrics em = FindMetrics(h, w);
                EnvelopeMetrics envelopeMetrics;

                if (em != null) {
                    // The clone keeps the template's other metrics but takes the blank's own
                    // height and width. The envelope reference is copied from the template
                    // explicitly.
                    envelopeMetrics = (EnvelopeMetrics)em.Clone();
                    envelopeMetrics.H = h;
                    envelopeMetrics.L = w;
                    envelopeMetrics.envelope = em.envelope;
                } else {
                    // No standard envelope fits, so fixed default layout values are used. The
                    // paper is A4 when the converted size fits within A4 in both directions, and
                    // A3 otherwise.
                    envelopeMetrics = new EnvelopeMetrics();
                    envelopeMetrics.InitH(h, 75.0f, 58.5f, 52.0f, 8f, 6.5f, 3.0f, 19.5f, 32.5f, 1.5f);
                    envelopeMetrics.InitL(w, 147.0f, 5.0f, 66.0f, 70.0f, 66.0f, 5.0f, 35.0f, 30.0f, 1.5f);
                    envelopeMetrics.InitPositionFonts(8.25f, 6.0f, 11.0f);
                    envelopeMetrics.SizeFontGALRIRIXText = 4.2f;
                    envelopeMetrics.PaperSizeA = (size.Height <= PrintEnvelopeManager.PaperSizeA4.Height) && (size.Width <= PrintEnvelopeManager.PaperSizeA4.Width) ? PrintEnvelopeManager.PaperSizeA4 : PrintEnvelopeManager.PaperSizeA3;
                }
                
                // Set in both branches, so every entry carries the blank's own converted paper
                // size.
                envelopeMetrics.PaperSize = size;
                metrics[i] = envelopeMetrics;

            }
            return metrics;
        }

        /// <summary>
        /// Returns the first entry in PrintEnvelopeManager.EnvelopesMetrics whose H and L are at
        /// least the blank's height and width, so the order of that list decides which fitting
        /// envelope is used. Returns null when none fits.
        /// </summary>
        private EnvelopeMetrics FindMetrics(int h, int w) {
            foreach (EnvelopeMetrics em in PrintEnvelopeManager.EnvelopesMetrics) {
                if (h <= em.H && w <= em.L) {
                    return em;
                }
            }
            return null;
        }

        public void DrawBackground(IPrinter g, int pageNum, ICustomBlank[] blanks) {
            // Draws only when frames are enabled in Settings or the target is not a real printer.
            if (Settings.GetInstance().ADrawFrames || !g.IsRealPrinter) {
                ICustomBlank blank = blanks[_CurrentIndex];
                int pageInd = pageNum - 1;
                // pageNum is 1-based. A number past the page count draws nothing, but 0 reaches
                // the indexer as -1.
                if (pageInd > blank.Pages.Count - 1) {
                    return;
                }
                IPageSpecification page = blank.Pages[pageInd] as IPageSpecification;

                string bgImgPath = Path.Combine(_ImgPath, page.BackgroundImagePath);
                // A missing image file is skipped without an error.
                if (File.Exists(bgImgPath)) {
                    // The using block releases the image file after drawing. The last argument is
                    // the inverse of the frames setting.
                    using(Image img = Image.FromFile(bgImgPath)) {
                        g.DrawImage(img, 0, 0, blank.Width, blank.Height, !Settings.GetInstance().ADrawFrames);            
                    }
                }
            }
        }

        /// <summary>
        /// Fills page pageNum of the selected blank from data. Template fields are matched to
        /// values by name prefix, and machine-readable index fields are drawn as big digits.
        /// </summary>
        public void Draw(IPrinter g, int pageNum, Data data, bool real, ICustomBlank[] blanks) {
            ICustomBlank blank = blanks[_CurrentIndex];
            int pageInd = pageNum - 1;
            if (pageInd > blank.Pages.Count - 1) {
                return;
            }
            IPageSpecification page = blank.Pages[pageInd] as IPageSpecification;

            // Both wrap modes are read once, so every field drawn in this call uses the same
            // values.
            WrapType wrap = this.WrapType;
            WrapType wrapAddress = this.WrapTypeAddress;
            
            // Keys are upper-cased field names, which is why every comparison below upper-cases
            // the other side.
            Hashtable fhash = FieldSpecificationUtil.PrepareHash(page.Fields);
            
            if (blank.TypeBlank == ETypeBlank.Letter) {
                // Dictionary.Add throws on a duplicate key, so every name added here must be
                // distinct, including the link classes' Name constants.
                IDictionary letterFieldValues = new Dictionary<string, InfoField>();
                letterFieldValues.Add("Строки «Кому»", new InfoField(data.ToName, wrap, false));
                // Only the address lines use WrapTypeAddress; every other field uses WrapType.
                letterFieldValues.Add("Строки «Куда»", new InfoField(data.ToAddr, wrapAddress, false));
                // Index fields pass stretch as true, so their digits are spread across the whole
                // line length.
                letterFieldValues.Add("Индекс места назначения", new InfoField(data.ToIndex, wrap, true));
                letterFieldValues.Add("Телефон получателя", new InfoField(data.ToPhoneToPrint, wrap, false));
                letterFieldValues.Add("Строки «От кого»", new InfoField(data.FromName, wrap, false));
                letterFieldValues.Add("Строки «Откуда»", new InfoField(data.FromAddr, wrapAddress, false));
                letterFieldValues.Add("Индекс места отправления", new InfoField(data.FromIndex, wrap, true));
                letterFieldValues.Add("Телефон отправителя", new InfoField(data.FromPhoneToPrint, wrap, false));
                letterFieldValues.Add("Отметки отправителя", new InfoField(data.NoteToPrint, wrap, false));
                letterFieldValues.Add("Исходящий номер", new InfoField(data.Number, wrap, false));
                letterFieldValues.Add("Почтампт", new InfoField(data.PostOfficeNameToPrint, wrap, false));
                letterFieldValues.Add("Вес", new InfoField(data.WeightToPrint, wrap, false));
                letterFieldValues.Add("Плата за пересылку", new InfoField(data.FeeForShippingToPrint, wrap, false));
                letterFieldValues.Add("Особые отметки", new InfoField(data.SpecialNote, wrap, false));
                letterFieldValues.Add("Сумма объявленной ценности", new InfoField(data.PriceToPrint, wrap, false));
                letterFieldValues.Add("Сумма наложенного платежа", new InfoField(data.AmountOfCODToPrint, wrap, false));
                letterFieldValues.Add("Номера документов", new InfoField(data.DocNumbers, wrap, false));
                letterFieldValues.Add("Расчетный счет отправителя", new InfoField(data.SenderRS, wrap, false));
                letterFieldValues.Add("Название банка отправителя", new InfoField(data.SenderNameBank, wrap, false));
                letterFieldValues.Add("БИК отправителя", new InfoField(data.SenderBIK, wrap, false));
                letterFieldValues.Add("К/с отправителя", new InfoField(data.SenderKS, wrap, false));
                letterFieldValues.Add("Название РКЦ отправителя", new InfoField(data.SenderNameRKC, wrap, false));
                letterFieldValues.Add("Расчетный счет получателя", new InfoField(data.RecipientRS, wrap, false));
                letterFieldValues.Add("Название банка получателя", new InfoField(data.RecipientNameBank, wrap, false));
                letterFieldValues.Add("БИК получателя", new InfoField(data.RecipientBIK, wrap, false));
                letterFieldValues.Add("К/с получателя", new InfoField(data.RecipientKS, wrap, false));
                letterFieldValues.Add("Название РКЦ получателя", new InfoField(data.RecipientNameRKC, wrap, false));
                letterFieldValues.Add("Серия паспорта отправителя", new InfoField(data.SenderPassportSeries, wrap, false));
                letterFieldValues.Add("Номер паспорта отправителя", new InfoField(data.SenderPassportNumber, wrap, false));
                letterFieldValues.Add("Дата выдачи паспорта отправителя", new InfoField(data.SenderPassportDateOfIssues, wrap, false));
                letterFieldValues.Add("Где выдан паспорт отправителя", new InfoField(data.SenderPassportWhoIssued, wrap, false));
                letterFieldValues.Add("Серия паспорта получателя", new InfoField(data.RecipientPassportSeries, wrap, false));
                letterFieldValues.Add("Номер паспорта получателя", new InfoField(data.RecipientPassportNumber, wrap, false));
                letterFieldValues.Add("Дата выдачи паспорта получателя", new InfoField(data.RecipientPassportDateOfIssues, wrap, false));
                letterFieldValues.Add("Где выдан паспорт получателя", new InfoField(data.RecipientPassportWhoIssued, wrap, false));
                letterFieldValues.Add("ИНН отправителя", new InfoField(data.SenderINN, wrap, false));
                letterFieldValues.Add("ИНН получателя", new InfoField(data.RecipientINN, wrap, false));
                letterFieldValues.Add("ОГРН отправителя", new InfoField(data.SenderOGRN, wrap, false));
                letterFieldValues.Add("ОГРН получателя", new InfoField(data.RecipientOGRN, wrap, false));

                // The address-part keys come from the link classes' Name constants, which those
                // classes also assign to their generated specifications.
                letterFieldValues.Add(ToStreetLink.Name, ToStreetLink.CreateInfoField(data.ToStreet, wrap));
                letterFieldValues.Add(ToCorpsLink.Name, ToCorpsLink.CreateInfoField(data.ToCorps, wrap));
                letterFieldValues.Add(ToBuildingLink.Name, ToBuildingLink.CreateInfoField(data.ToBuilding, wrap));
                letterFieldValues.Add(ToFlatLink.Name, ToFlatLink.CreateInfoField(data.ToFlat, wrap));
                letterFieldValues.Add(ToCityLink.Name, ToCityLink.CreateInfoField(data.ToCity, wrap));
                letterFieldValues.Add(ToHouseNoLink.Name, ToHouseNoLink.CreateInfoField(data.ToHouseNo, wrap));
                letterFieldValues.Add("Республика/край/область места назначения", ToStateLink.CreateInfoField(data.ToState, wrap));

                // Every key is tested against each template field with StartsWith, so a field
                // whose name adds a suffix still matches its base key. A field that matches
                // several keys is drawn once per match.
                foreach (string fname in fhash.Keys) {
                    // The machine-processing index is tested first and never reaches the value
                    // table; it is drawn from the destination index.
                    if (fname.StartsWith("Индекс для машинной обработки".ToUpper())) {
                        DrawPostIndex(fhash[fname] as IFieldSpecification, data.ToIndex, g, real);
                    } else {
                        foreach (string key in letterFieldValues.Keys) {
                            if (fname.StartsWith(key.ToUpper())) {
                                InfoField f = letterFieldValues[key] as InfoField;
                                // A null value skips drawing, but an empty string still goes to
                                // DrawField.
                                if(f.Value != null){
                                    DrawField(fhash, fname, f.Value, g, real, f.WrapType, f.Stretch);
                                }
                            }
                        }
                    }
                }
            } else if (blank.TypeBlank == ETypeBlank.Notify){
                // The notification swaps the roles: the To lines carry the sender's name and
                // notify address, and the From lines carry the recipient's name, address and
                // index.
                IDictionary notifyFieldValues = new Dictionary<string, InfoField>();
                //Поля уведомления
                notifyFieldValues.Add("Строки «Кому»", new InfoField(data.FromName, wrap, false));
                notifyFieldValues.Add("Строки «Куда»", new InfoField(data.NotifyAddrFrom, wrapAddress, false));
                notifyFieldValues.Add("Индекс места назначения", new InfoField(data.NotifyIndexFrom, wrap, true));
                notifyFieldValues.Add("Телефон отправителя", new InfoField(data.FromPhoneToPrint, wrap, false));
                notifyFieldValues.Add("Телефон получателя", new InfoField(data.ToPhoneToPrint, wrap, false));
                notifyFieldValues.Add("Строки «От кого»", new InfoField(data.ToName, wrap, false));
                // String concatenation treats a null part as empty, so this value is never null
                // and is always passed to DrawField.
                notifyFieldValues.Add("Строки «Откуда»", new InfoField(data.ToAddr + data.NotePostfixForAddress, wrapAddress, false));
                notifyFieldValues.Add("Индекс места отправления", new InfoField(data.ToIndex, wrap, true));
                notifyFieldValues.Add("Отметки отправителя", new InfoField(data.NoteToPrint, wrap, false));
                notifyFieldValues.Add("Исходящий номер", new InfoField(data.Number, wrap, false));
                notifyFieldValues.Add("Почтампт", new InfoField(data.PostOfficeNameToPrint, wrap, false));
                // The postal number is stretched across its line like the indexes.
                notifyFieldValues.Add("Номер идентификатора", new InfoField(data.PostalNumber, wrap, true));
                notifyFieldValues.Add("Номера документов", new InfoField(data.DocNumbers, wrap, false));
                notifyFieldValues.Add("Расчетный счет отправителя", new InfoField(data.SenderRS, wrap, false));
                notifyFieldValues.Add("Название банка отправителя", new InfoField(data.SenderNameBank, wrap, false));
                notifyFieldValues.Add("БИК отправителя", new InfoField(data.SenderBIK, wrap, false));
                notifyFieldValues.Add("К/с отправителя", new InfoField(data.SenderKS, wrap, false));
                notifyFieldValues.Add("Название РКЦ отправителя", new InfoField(data.SenderNameRKC, wrap, false));
                notifyFieldValues.Add("Расчетный счет получателя", new InfoField(data.RecipientRS, wrap, false));
                notifyFieldValues.Add("Название банка получателя", new InfoField(data.RecipientNameBank, wrap, false));
                notifyFieldValues.Add("БИК получателя", new InfoField(data.RecipientBIK, wrap, false));
                notifyFieldValues.Add("К/с получателя", new InfoField(data.RecipientKS, wrap, false));
                notifyFieldValues.Add("Название РКЦ получателя", new InfoField(data.RecipientNameRKC, wrap, false));
                notifyFieldValues.Add("Серия паспорта отправителя", new InfoField(data.SenderPassportSeries, wrap, false));
                notifyFieldValues.Add("Номер паспорта отправителя", new InfoField(data.SenderPassportNumber, wrap, false));
                notifyFieldValues.Add("Дата выдачи паспорта отправителя", new InfoField(data.SenderPassportDateOfIssues, wrap, false));
                notifyFieldValues.Add("Где выдан паспорт отправителя", new InfoField(data.SenderPassportWhoIssued, wrap, false));
                notifyFieldValues.Add("Серия паспорта получателя", new InfoField(data.RecipientPassportSeries, wrap, false));
                notifyFieldValues.Add("Номер паспорта получателя", new InfoField(data.RecipientPassportNumber, wrap, false));
                notifyFieldValues.Add("Дата выдачи паспорта получателя", new InfoField(data.RecipientPassportDateOfIssues, wrap, false));
                notifyFieldValues.Add("Где выдан паспорт получателя", new InfoField(data.RecipientPassportWhoIssued, wrap, false));
                notifyFieldValues.Add("ИНН отправителя", new InfoField(data.SenderINN, wrap, false));
                notifyFieldValues.Add("ИНН получателя", new InfoField(data.RecipientINN, wrap, false));
                notifyFieldValues.Add("ОГРН отправителя", new InfoField(data.SenderOGRN, wrap, false));
                notifyFieldValues.Add("ОГРН получателя", new InfoField(data.RecipientOGRN, wrap, false));

                foreach(string fname in fhash.Keys) {
                    // This blank type has separate sender and destination machine-processing index
                    // fields, and each is drawn from its own index.
                    if (fname.StartsWith("Индекс отправителя для машинной обработки".ToUpper())) {
                        DrawPostIndex(fhash[fname] as IFieldSpecification, data.FromIndex, g, real);
                    } else if (fname.StartsWith("Индекс назначения для машинной обработки".ToUpper())) {
                        DrawPostIndex(fhash[fname] as IFieldSpecification, data.ToIndex, g, real);
                    } else {
                        foreach (string key in notifyFieldValues.Keys) {
                            if (fname.StartsWith(key.ToUpper())) {
                                InfoField f = notifyFieldValues[key] as InfoField;
                                if (f.Value != null) {
                                    DrawField(fhash, fname, f.Value, g, real, f.WrapType, f.Stretch);
                                }
                            }
                        }
                    }
                }

            }
        }
        #endregion

        #region Private Method

        /// <summary>
        /// Looks the field up again by its key. A missing or disabled specification draws nothing,
        /// although the Echo line is written before that check.
        /// </summary>
        private void DrawField(Hashtable hash, string fname, string text, IPrinter g, bool real, WrapType wrap,bool stretch) {
            g.Echo(string.Format("DrawField. Key: {0} Value: {1}", fname, text));
            IFieldSpecification field = hash[fname.ToUpper()] as IFieldSpecification;
            if (field != null && field.Enabled) {
                DrawField(field, text, g, real, wrap,stretch);
            }
        }

        /// <summary>
        /// Wraps the text into the field's lines, then draws each enabled line, extra lines before
        /// normal ones, with its preview frame first.
        /// </summary>
        private void DrawField(IFieldSpecification field, string text, IPrinter g, bool real, WrapType wrap,bool stretch) {
            //Рисуем строки
            
            using (StringFormat sf = new StringFormat(StringFormatFlags.NoWrap))
            {


                sf.LineAlignment = StringAlignment.Near;

                // wrapper.Lines maps each line location to its wrapped text, or to null for a line
                // left empty.
                using (TextWrapper wrapper = new TextWrapper(text, 0.1f, field, g))
                {
                    wrapper.Wrap(wrap);

                    // Copies into a new list, so the field's own line collections are not changed.
                    ArrayList locations = new ArrayList(field.ExtraLocation.Lines);
                    locations.AddRange(field.NormalLocation.Lines);
                    foreach (ITextLineLocation location in locations)
                    {
                        if (location.Enabled)
                        {
                            // Frame label: normal lines are numbered 1, 2, and so on, and extra
                            // lines -1, -2, and so on. A location found in both lists takes the
                            // extra number because it is checked second.
                            int numLine = 0;
                            if (field.NormalLocation.Lines.IndexOf(location) != -1)
                            {
                                numLine = field.NormalLocation.Lines.IndexOf(location) + 1;
                            }
                            if (field.ExtraLocation.Lines.IndexOf(location) != -1)
                            {
                                numLine = -(field.ExtraLocation.Lines.IndexOf(location) + 1);
                            }
                            DrawLineFrame(field, location, g, real, numLine);
                            // A null line gets only its frame. In the offset below, MaxFontHeight
                            // 5 with a 3.5 font moves Y down by 1.5.
                            if (wrapper.Lines[location] != null)
                            {
                                //Если указана высота самого большого символа,
                                //то смещаем текст, чтобы нижняяя граница маленьких и больших
                                //символов стояли на одной линии.
                                PointF point = new PointF(location.X,
                                                            location.Y + (field.MaxFontHeight - wrapper.Font.Size));
                                if (field.Align == FieldContentAlignment.Justify)
                                {
                                    //распределяем по ширине. для каждой буквы по сути
                                    float requiredLength = (location.Length / field.ExpectedCountOfChars);
                                    // Each character gets a cell of width Length /
                                    // ExpectedCountOfChars and is centred in it by half its
                                    // measured width. With Length 60 and 6 expected characters,
                                    // the cells are 10 wide and character 2 is centred at X + 25.
                                    string value = wrapper.Lines[location].ToString();
                                    for (int i = 0; i < value.Length; i++)
                                    {
                                        string sym = value[i].ToString();
                                        float symX = point.X + i * requiredLength + requiredLength / 2 - g.MeasureString(sym, wrapper.Font).Width / 2;
                                        g.DrawString(sym, wrapper.Font, Brushes.Black, symX, point.Y, sf);
                                    }
                                }
                                else
                                {
                                    // Stretch spreads the characters to fill the line length;
                                    // otherwise the wrapped text is drawn from the line's left
                                    // edge.
                                    if (stretch)
                                    {
                                        DrawTextStretch(g, wrapper.Lines[location].ToString(), wrapper.Font, Brushes.Black, point.X, point.Y, location.Length, sf);
                                    }
                                    else
                                        g.DrawString(wrapper.Lines[location].ToString(), wrapper.Font, Brushes.Black, point.X, point.Y, sf);
                                }
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Draws only in preview, when real is false. It draws the line number right-aligned at the
        /// line's start point, and a rectangle as long as the line and MaxFontHeight tall, both in
        /// the field colour.
        /// </summary>
        private void DrawLineFrame(IFieldSpecification field, ITextLineLocation line, IPrinter g, bool real, int numLine)
        {
            if (!real)
            {
                using (StringFormat sf = new StringFormat())
                {
                    sf.Alignment = StringAlignment.Far;
                    using (Font font = new Font(field.FontName, field.MaxFontHeight, GraphicsUnit.Millimeter))
                    {
                        using (Brush brush = new SolidBrush(field.Color))
                        {
                            g.DrawString(numLine.ToString(), font, brush, line.X, line.Y, sf);
                        }
                    }
                }
                using (Pen pen = new Pen(field.Color, 0.2f))
                {
                    g.DrawRectangle(pen, line.X, line.Y, line.Length, field.MaxFontHeight);
                }
            }
        }

        /// <summary>
        /// Uses only the first normal line's position, so the field needs at least one normal line.
        /// The frame is labelled 1, and a disabled field draws nothing.
        /// </summary>
        private void DrawPostIndex(IFieldSpecification field, string postIndex, IPrinter g, bool real) {
            if (field.Enabled) {
                PrintEnvelopeManager.DrawBigDigits(g, ((ITextLineLocation)field.NormalLocation.Lines[0]).X, ((ITextLineLocation)field.NormalLocation.Lines[0]).Y, postIndex);
                DrawLineFrame(field, ((ITextLineLocation)field.NormalLocation.Lines[0]), g, real, 1);
            }
        }
        #endregion

        /// <summary>
        /// Spreads the leftover width evenly over the gaps between characters: length 50 and six
        /// characters measuring 30 in total give five gaps of 4. A single character is drawn at x,
        /// since the non-finite gap from dividing by zero is added only after it. Text wider than
        /// length gets a negative gap and overlaps, and empty text draws nothing.
        /// </summary>
        private void DrawTextStretch(IPrinter g, string text, Font f, Brush brush, float x, float y, float length, StringFormat sf)
        {
            float textLength = 0f;

            for (int i = 0; i < text.Length; i++)
            {
                textLength += g.MeasureString(text.Substring(i, 1), f).Width;
            }

            float dist = (length - textLength) / (text.Length - 1);

            float pos = 0f;
            for (int i = 0; i < text.Length; i++)
            {
                g.DrawString(text.Substring(i, 1), f, brush, x + pos, y, sf);
                pos += g.MeasureString(text.Substring(i, 1), f).Width + dist;
            }
        }



        #region Load/Save Blanks
        
        /// <summary>
        /// Reads every *.xml file in lbkPath in sorted name order and names each blank from its
        /// file name. Each page's background path is prefixed with imgPath.
        /// </summary>
        private static ICustomBlank[] LoadCustomBlanksXml(string lbkPath, string imgPath)
        {
            string[] fileNames = Directory.GetFiles(lbkPath, "*.xml");
            Array.Sort(fileNames);
            ArrayList blanks = new ArrayList();

            foreach (string fileName in fileNames)
            {
                if (File.Exists(fileName))
                {
                    ICustomBlank blank = FileUtils.LoadFromXmlFile(fileName);
                    // The name drops the file name's first four characters and turns underscores
                    // into spaces, so ABCDLetter_A4.xml becomes "Letter A4". A name shorter than
                    // four characters makes Substring throw.
                    blank.Name = Path.GetFileNameWithoutExtension(fileName).Substring(4).Replace("_", " ");
                    foreach (IPageSpecification page in blank.Pages)
                    {
                        page.BackgroundImagePath = Path.Combine(imgPath, page.BackgroundImagePath);
                    }
                    blanks.Add(blank);
                }
            }

            return (ICustomBlank[])blanks.ToArray(typeof(ICustomBlank));
        }

        /// <summary>
        /// The paired log calls in the try and finally blocks mark entry and exit, even when
        /// loading throws.
        /// </summary>
        public static ICustomBlank[] LoadCustomBlank(string lbkPath, string imgPath)
        {
            log.ErrorFormat("load blanks from \"{0}\" <", lbkPath);
            try
            {
                // An empty path, a missing folder or a null path, which fails Directory.Exists,
                // yields an empty array instead of an exception.
                if (lbkPath == "" || !Directory.Exists(lbkPath))
                {
                    return new ICustomBlank[0];
                }
                return LoadCustomBlanksXml(lbkPath, imgPath);
		    }
		    finally
            {
                log.ErrorFormat("load blanks from \"{0}\" >", lbkPath);
            }
        }


        /// <summary>
        /// Copies first and then second into a new array. If one argument is null, the other array
        /// itself is returned, and two nulls give null.
        /// </summary>
        public static ICustomBlank[] MergeCustomBlank(ICustomBlank[] firstBlanks, ICustomBlank[] secondBlanks) {
            if (firstBlanks == null) {
                return secondBlanks;
            }
            if (secondBlanks == null) {
                return firstBlanks;
            }
            ICustomBlank[] temp = new ICustomBlank[firstBlanks.Length + secondBlanks.Length];
            int i = 0;
            foreach (ICustomBlank cb in firstBlanks) {
                temp[i] = cb;
                i++;
            }
            foreach (ICustomBlank cb in secondBlanks) {
                temp[i] = cb;
                i++;
            }
            return temp;
        }
    }

    #endregion

    
}
