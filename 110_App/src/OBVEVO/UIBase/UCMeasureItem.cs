namespace OBVEVO.UIBase
{
    using App.Resources;
    using Microsoft.VisualBasic.CompilerServices;
    using OBVEVO;
    using OBVEVO.Domain.Procedures;
    using System;
    using System.Collections.Generic;
    using System.CodeDom.Compiler;
    using System.ComponentModel;
    using System.Diagnostics;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using System.Threading;
    using System.Windows;
    using System.Windows.Controls;
    using System.Windows.Documents;
    using System.Windows.Input;
    using System.Windows.Media;

    [DesignerGenerated, ComVisible(true)]
    public class UCMeasureItem : UserControl, System.Windows.Markup.IComponentConnector
    {
        public delegate void EditRequestedHandler(int key);

        public delegate void DeleteRequestedHandler(int key);

        public delegate void MailOutRequestedHandler(Guid ID);

        public delegate void MailInRequestedHandler(Guid ID);

        private static EditRequestedHandler editRequested;
        private static DeleteRequestedHandler deleteRequested;
        private static MailOutRequestedHandler mailOutRequested;
        private static MailInRequestedHandler mailInRequested;
        private string measureDate;
        private string measureType;
        private string acceptedMeasure;
        private string measureResult;
        private int measureNumber;
        private string recipientTitle;
        private bool fromRecords;
        private bool notFromRecords;
        private bool resultShown;
        private bool mailInShown;
        private bool noRecipient;
        private string outgoingDetails;
        private Guid? outgoingId;
        private string recipientName;
        private string displayText;
        private List<UCMeasureMailIn> incomingMails;
        private static MeasureInfo currentMeasure;
        private Grid measureGrid;
        private Label lblMeasureNumber;
        private Label lblMeasureDate;
        private TextBlock lblMeasureType;
        private Button btnEditMeasure;
        private Button btnDeleteMeasure;
        private Grid gridMailSender;
        private Label lblRequestTo;
        private TextBlock lblMailSender;
        private Grid gridMeasureText;
        private Label lblMeasureTextHeader;
        private Label lblMeasureText;
        private TextBlock txtMeasureText;
        private Grid gridMailOut;
        private TextBlock linkMailOut;
        private Grid gridMeasureResult;
        private Label lblMeasureResultHeader;
        private Label lblMeasureResult;
        private TextBlock txtMeasureResult;
        private TextBlock linkMailIn;
        private Grid gridMailIn;
        private ListBox lbMeasureMailInList;
        private bool contentLoaded;

        public UCMeasureItem() {
            this.InitializeComponent();
        }

        public static void AddEditRequested(EditRequestedHandler handler)
        {
            EditRequestedHandler current = UCMeasureItem.editRequested;
            EditRequestedHandler objB;
            do
            {
                objB = current;
                EditRequestedHandler combined = (EditRequestedHandler) Delegate.Combine(objB, handler);
                current = Interlocked.CompareExchange<EditRequestedHandler>(ref UCMeasureItem.editRequested, combined, objB);
            }
            while ((object) current != (object) objB);
        }

        public static void RemoveEditRequested(EditRequestedHandler handler)
        {
            EditRequestedHandler current = UCMeasureItem.editRequested;
            EditRequestedHandler objB;
            do
            {
                objB = current;
                EditRequestedHandler removed = (EditRequestedHandler) Delegate.Remove(objB, handler);
                current = Interlocked.CompareExchange<EditRequestedHandler>(ref UCMeasureItem.editRequested, removed, objB);
            }
            while ((object) current != (object) objB);
        }

        public static void AddDeleteRequested(DeleteRequestedHandler handler)
        {
            DeleteRequestedHandler current = UCMeasureItem.deleteRequested;
            DeleteRequestedHandler objB;
            do
            {
                objB = current;
                DeleteRequestedHandler combined = (DeleteRequestedHandler) Delegate.Combine(objB, handler);
                current = Interlocked.CompareExchange<DeleteRequestedHandler>(ref UCMeasureItem.deleteRequested, combined, objB);
            }
            while ((object) current != (object) objB);
        }

        public static void RemoveDeleteRequested(DeleteRequestedHandler handler)
        {
            DeleteRequestedHandler current = UCMeasureItem.deleteRequested;
            DeleteRequestedHandler objB;
            do
            {
                objB = current;
                DeleteRequestedHandler removed = (DeleteRequestedHandler) Delegate.Remove(objB, handler);
                current = Interlocked.CompareExchange<DeleteRequestedHandler>(ref UCMeasureItem.deleteRequested, removed, objB);
            }
            while ((object) current != (object) objB);
        }

        public static void AddMailOutRequested(MailOutRequestedHandler handler)
        {
            MailOutRequestedHandler current = UCMeasureItem.mailOutRequested;
            MailOutRequestedHandler objB;
            do
            {
                objB = current;
                MailOutRequestedHandler combined = (MailOutRequestedHandler) Delegate.Combine(objB, handler);
                current = Interlocked.CompareExchange<MailOutRequestedHandler>(ref UCMeasureItem.mailOutRequested, combined, objB);
            }
            while ((object) current != (object) objB);
        }

        public static void RemoveMailOutRequested(MailOutRequestedHandler handler)
        {
            MailOutRequestedHandler current = UCMeasureItem.mailOutRequested;
            MailOutRequestedHandler objB;
            do
            {
                objB = current;
                MailOutRequestedHandler removed = (MailOutRequestedHandler) Delegate.Remove(objB, handler);
                current = Interlocked.CompareExchange<MailOutRequestedHandler>(ref UCMeasureItem.mailOutRequested, removed, objB);
            }
            while ((object) current != (object) objB);
        }

        public static void AddMailInRequested(MailInRequestedHandler handler)
        {
            MailInRequestedHandler current = UCMeasureItem.mailInRequested;
            MailInRequestedHandler objB;
            do
            {
                objB = current;
                MailInRequestedHandler combined = (MailInRequestedHandler) Delegate.Combine(objB, handler);
                current = Interlocked.CompareExchange<MailInRequestedHandler>(ref UCMeasureItem.mailInRequested, combined, objB);
            }
            while ((object) current != (object) objB);
        }

        public static void RemoveMailInRequested(MailInRequestedHandler handler)
        {
            MailInRequestedHandler current = UCMeasureItem.mailInRequested;
            MailInRequestedHandler objB;
            do
            {
                objB = current;
                MailInRequestedHandler removed = (MailInRequestedHandler) Delegate.Remove(objB, handler);
                current = Interlocked.CompareExchange<MailInRequestedHandler>(ref UCMeasureItem.mailInRequested, removed, objB);
            }
            while ((object) current != (object) objB);
        }

        public string GetMeasureDate() {
            return this.measureDate;
        }

        public void SetMeasureDate(string value) {
            this.measureDate = value;
        }

        public string GetMeasureType() {
            return this.measureType;
        }

        public void SetMeasureType(string value) {
            this.measureType = value;
        }

        public string GetAcceptedMeasure() {
            return this.acceptedMeasure;
        }

        public void SetAcceptedMeasure(string value) {
            this.acceptedMeasure = value;
        }

        public string GetMeasureResult() {
            return this.measureResult;
        }

        public void SetMeasureResult(string value) {
            this.measureResult = value;
        }

        public int GetMeasureNumber() {
            return this.measureNumber;
        }

        public void SetMeasureNumber(int value) {
            this.measureNumber = value;
        }

        public string GetRecipientTitle() {
            return this.recipientTitle;
        }

        public void SetRecipientTitle(string value) {
            this.recipientTitle = value;
        }

        public bool GetFromRecords() {
            return this.fromRecords;
        }

        public void SetFromRecords(bool value) {
            this.fromRecords = value;
        }

        public bool GetNotFromRecords() {
            return this.notFromRecords;
        }

        public void SetNotFromRecords(bool value) {
            this.notFromRecords = value;
        }

        public bool GetResultShown() {
            return this.resultShown;
        }

        public void SetResultShown(bool value) {
            this.resultShown = value;
        }

        public bool GetMailInShown() {
            return this.mailInShown;
        }

        public void SetMailInShown(bool value) {
            this.mailInShown = value;
        }

        public bool GetNoRecipient() {
            return this.noRecipient;
        }

        public void SetNoRecipient(bool value) {
            this.noRecipient = value;
        }

        public string GetOutgoingDetails() {
            return this.outgoingDetails;
        }

        public void SetOutgoingDetails(string value) {
            this.outgoingDetails = value;
        }

        public Guid? GetOutgoingId() {
            return this.outgoingId;
        }

        public void SetOutgoingId(Guid? value) {
            this.outgoingId = value;
        }

        public string GetRecipientName() {
            return this.recipientName;
        }

        public void SetRecipientName(string value) {
            this.recipientName = value;
        }

        public string GetDisplayText() {
            return this.displayText;
        }

        public void SetDisplayText(string value) {
            this.displayText = value;
        }

        public List<UCMeasureMailIn> GetIncomingMails() {
            return this.incomingMails;
        }

        public void SetIncomingMails(List<UCMeasureMailIn> value) {
            this.incomingMails = value;
        }

        public static MeasureInfo GetCurrentMeasure() {
            return UCMeasureItem.currentMeasure;
        }

        public static void SetCurrentMeasure(MeasureInfo value) {
            UCMeasureItem.currentMeasure = value;
        }

        public void LoadMeasure(MeasureInfo Info)
        {
            IEnumerator<MeasureMailReply> enumerator;
            UCMeasureItem.SetCurrentMeasure(Info);
            DateTime? nullable = Info.ДатаПринятойМеры;
            if ((nullable.HasValue ? new bool?(DateTime.Compare(nullable.GetValueOrDefault(), DateTime.MinValue) > 0) : null).GetValueOrDefault())
            {
                nullable = Info.ДатаПринятойМеры;
                this.SetMeasureDate(nullable.Value.ToShortDateString());
            }
            else
            {
                this.SetMeasureDate(string.Empty);
            }
            this.SetMeasureType(Info.ВидМеры);
            this.SetAcceptedMeasure(Conversions.ToString((string.IsNullOrEmpty(Info.ПринятаяМера) ? string.Empty : Info.ПринятаяМера.Trim())));
            this.SetMeasureResult(Conversions.ToString((string.IsNullOrEmpty(Info.Результат) ? string.Empty : Info.Результат)));
            this.SetMeasureNumber(Info.Номер);
            this.SetFromRecords(Info.ИзДелопроизводства);
            this.SetNotFromRecords(!this.GetFromRecords());
            this.SetOutgoingDetails(Conversions.ToString((string.IsNullOrEmpty(Info.ДанныеОбИсходящем) ? string.Empty : Info.ДанныеОбИсходящем)));
            if (Info.IDИсходящего.HasValue)
            {
                this.SetOutgoingId(Info.IDИсходящего.Value);
            }
            this.SetNoRecipient(string.IsNullOrEmpty(Info.НаименованиеПолучателя));
            this.SetRecipientName(Conversions.ToString(this.GetNoRecipient() ? StringTable.BOC() : Info.НаименованиеПолучателя));
            if (this.GetFromRecords() && string.IsNullOrEmpty(Info.Результат))
            {
                this.SetMeasureResult(StringTable.BOc());
                this.SetMailInShown(true);
            }
            if (this.GetFromRecords() && !string.IsNullOrEmpty(Info.Результат))
            {
                this.SetResultShown(true);
                this.SetIncomingMails(new List<UCMeasureMailIn>());
                if (Info.Входящие.Count > 0)
                {
                    enumerator = Info.Входящие.GetEnumerator();
                    try
                    {
                        while (enumerator.MoveNext())
                        {
                            MeasureMailReply Email = enumerator.Current;
                            UCMeasureMailIn item = new UCMeasureMailIn();
                            item.LoadFromReply(Email);
                            this.GetIncomingMails().Add(item);
                        }
                    }
                    finally
                    {
                        enumerator.Dispose();
                    }
                }
            }
        }

        private void BtnEditMeasure_Click(object sender, RoutedEventArgs e)
        {
            UCMeasureItem.EditRequestedHandler handler = UCMeasureItem.editRequested;
            if (handler != null)
            {
                handler(Conversions.ToInteger(((Button) sender).Tag));
            }
        }

        private void BtnDeleteMeasure_Click(object sender, RoutedEventArgs e)
        {
            UCMeasureItem.DeleteRequestedHandler handler = UCMeasureItem.deleteRequested;
            if (handler != null)
            {
                handler(Conversions.ToInteger(((Button) sender).Tag));
            }
        }

        private void LinkMailOut_Click(object sender, RoutedEventArgs e)
        {
            UCMeasureItem.MailOutRequestedHandler handler = UCMeasureItem.mailOutRequested;
            if (handler != null)
            {
                object tag = ((Hyperlink) sender).Tag;
                handler(tag == null ? default(Guid) : (Guid) tag);
            }
        }

        private void LinkMailIn_Click(object sender, RoutedEventArgs e)
        {
            UCMeasureItem.MailInRequestedHandler handler = UCMeasureItem.mailInRequested;
            if (handler != null)
            {
                object tag = ((Hyperlink) sender).Tag;
                handler(tag == null ? default(Guid) : (Guid) tag);
            }
        }

        private void UCMeasureItem_Loaded(object sender, RoutedEventArgs e)
        {
            PresentationSource.FromVisual((Visual) sender).ContentRendered += new EventHandler(this.Source_ContentRendered);
        }

        private void Source_ContentRendered(object sender, EventArgs e)
        {
            if (this.GetLinkMailIn().Visibility == Visibility.Visible)
            {
                this.GetLblMeasureResult().FontStyle = FontStyles.Italic;
            }
            this.ResizeSections();
            ((PresentationSource) sender).ContentRendered -= new EventHandler(this.Source_ContentRendered);
        }

        private void LblMeasureText_SizeChanged(object sender, SizeChangedEventArgs e)
        {
            this.ResizeSections();
        }

        private void LblMeasureResult_SizeChanged(object sender, SizeChangedEventArgs e)
        {
            this.ResizeSections();
        }

        private void ResizeSections() {
            this.GetLblMeasureText().Height = (this.GetTxtMeasureText().ActualHeight + this.GetLblMeasureText().Padding.Top) + this.GetLblMeasureText().Padding.Bottom;
            double textGrowth = this.GetLblMeasureText().Height - this.GetLblMeasureText().MinHeight;
            this.GetGridMeasureText().Height = this.GetGridMeasureText().MinHeight + textGrowth;
            this.GetGridMeasureResult().Margin = new System.Windows.Thickness(this.GetGridMeasureResult().Margin.Left, this.GetGridMeasureText().Margin.Top + this.GetGridMeasureText().Height, this.GetGridMeasureResult().Margin.Right, this.GetGridMeasureResult().Margin.Bottom);
            this.GetLblMeasureResult().Height = (this.GetTxtMeasureResult().ActualHeight + this.GetLblMeasureResult().Padding.Top) + this.GetLblMeasureResult().Padding.Bottom;
            double resultGrowth = this.GetLblMeasureResult().Height - this.GetLblMeasureResult().MinHeight;
            this.GetGridMeasureResult().Height = this.GetGridMeasureResult().MinHeight + resultGrowth;
            this.GetMeasureGrid().Height = (this.GetMeasureGrid().MinHeight + textGrowth) + resultGrowth;
            if (this.GetGridMailOut().Visibility == Visibility.Visible)
            {
                this.GetGridMailOut().Height = this.GetGridMailOut().MinHeight;
                Grid gridText = this.GetGridMeasureText();
                gridText.Height += this.GetGridMailOut().Height;
                Grid gridMain = this.GetMeasureGrid();
                gridMain.Height += this.GetGridMailOut().Height;
            }
            if (this.GetGridMailIn().Visibility == Visibility.Visible)
            {
                this.GetGridMailIn().Height = this.GetLbMeasureMailInList().ActualHeight;
                Grid gridResult = this.GetGridMeasureResult();
                gridResult.Height += this.GetGridMailIn().Height;
                Grid gridMain = this.GetMeasureGrid();
                gridMain.Height += this.GetGridMailIn().Height;
            }
        }

        private void MeasureGrid_MouseDown(object sender, MouseButtonEventArgs e)
        {
            if (e.LeftButton == MouseButtonState.Pressed && e.ClickCount == 2)
            {
                UCMeasureItem.EditRequestedHandler handler = UCMeasureItem.editRequested;
                if (handler != null)
                {
                    handler(Conversions.ToInteger(((Grid) sender).Tag));
                }
            }
        }

        internal virtual Grid GetMeasureGrid() {
            return this.measureGrid;
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        internal virtual void SetMeasureGrid(Grid value) {
            this.measureGrid = value;
        }

        internal virtual Label GetLblMeasureNumber() {
            return this.lblMeasureNumber;
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        internal virtual void SetLblMeasureNumber(Label value) {
            this.lblMeasureNumber = value;
        }

        internal virtual Label GetLblMeasureDate() {
            return this.lblMeasureDate;
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        internal virtual void SetLblMeasureDate(Label value) {
            this.lblMeasureDate = value;
        }

        internal virtual TextBlock GetLblMeasureType() {
            return this.lblMeasureType;
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        internal virtual void SetLblMeasureType(TextBlock value) {
            this.lblMeasureType = value;
        }

        internal virtual Button GetBtnEditMeasure() {
            return this.btnEditMeasure;
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        internal virtual void SetBtnEditMeasure(Button value) {
            this.btnEditMeasure = value;
        }

        internal virtual Button GetBtnDeleteMeasure() {
            return this.btnDeleteMeasure;
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        internal virtual void SetBtnDeleteMeasure(Button value) {
            this.btnDeleteMeasure = value;
        }

        internal virtual Grid GetGridMailSender() {
            return this.gridMailSender;
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        internal virtual void SetGridMailSender(Grid value) {
            this.gridMailSender = value;
        }

        internal virtual Label GetLblRequestTo() {
            return this.lblRequestTo;
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        internal virtual void SetLblRequestTo(Label value) {
            this.lblRequestTo = value;
        }

        internal virtual TextBlock GetLblMailSender() {
            return this.lblMailSender;
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        internal virtual void SetLblMailSender(TextBlock value) {
            this.lblMailSender = value;
        }

        internal virtual Grid GetGridMeasureText() {
            return this.gridMeasureText;
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        internal virtual void SetGridMeasureText(Grid value) {
            this.gridMeasureText = value;
        }

        internal virtual Label GetLblMeasureTextHeader() {
            return this.lblMeasureTextHeader;
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        internal virtual void SetLblMeasureTextHeader(Label value) {
            this.lblMeasureTextHeader = value;
        }

        internal virtual Label GetLblMeasureText() {
            return this.lblMeasureText;
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        internal virtual void SetLblMeasureText(Label value) {
            this.lblMeasureText = value;
        }

        internal virtual TextBlock GetTxtMeasureText() {
            return this.txtMeasureText;
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        internal virtual void SetTxtMeasureText(TextBlock value) {
            this.txtMeasureText = value;
        }

        internal virtual Grid GetGridMailOut() {
            return this.gridMailOut;
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        internal virtual void SetGridMailOut(Grid value) {
            this.gridMailOut = value;
        }

        internal virtual TextBlock GetLinkMailOut() {
            return this.linkMailOut;
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        internal virtual void SetLinkMailOut(TextBlock value) {
            this.linkMailOut = value;
        }

        internal virtual Grid GetGridMeasureResult() {
            return this.gridMeasureResult;
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        internal virtual void SetGridMeasureResult(Grid value) {
            this.gridMeasureResult = value;
        }

        internal virtual Label GetLblMeasureResultHeader() {
            return this.lblMeasureResultHeader;
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        internal virtual void SetLblMeasureResultHeader(Label value) {
            this.lblMeasureResultHeader = value;
        }

        internal virtual Label GetLblMeasureResult() {
            return this.lblMeasureResult;
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        internal virtual void SetLblMeasureResult(Label value) {
            this.lblMeasureResult = value;
        }

        internal virtual TextBlock GetTxtMeasureResult() {
            return this.txtMeasureResult;
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        internal virtual void SetTxtMeasureResult(TextBlock value) {
            this.txtMeasureResult = value;
        }

        internal virtual TextBlock GetLinkMailIn() {
            return this.linkMailIn;
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        internal virtual void SetLinkMailIn(TextBlock value) {
            this.linkMailIn = value;
        }

        internal virtual Grid GetGridMailIn() {
            return this.gridMailIn;
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        internal virtual void SetGridMailIn(Grid value) {
            this.gridMailIn = value;
        }

        internal virtual ListBox GetLbMeasureMailInList() {
            return this.lbMeasureMailInList;
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        internal virtual void SetLbMeasureMailInList(ListBox value) {
            this.lbMeasureMailInList = value;
        }

        [GeneratedCode("PresentationBuildTasks", "4.0.0.0"), DebuggerNonUserCode]
        public void InitializeComponent()
        {
            if (!this.contentLoaded)
            {
                this.contentLoaded = true;
                Uri resourceLocator = new Uri(StringTable.BOD(), UriKind.Relative);
                Application.LoadComponent(this, resourceLocator);
            }
        }

        [GeneratedCode("PresentationBuildTasks", "4.0.0.0"), EditorBrowsable(EditorBrowsableState.Never), DebuggerNonUserCode]
        public void Connect(int connectionId, object target) {
            switch (connectionId)
            {
                case 1:
                    ((UCMeasureItem) target).Loaded += new RoutedEventHandler(this.UCMeasureItem_Loaded);
                    break;
                case 2:
                    this.SetMeasureGrid((Grid) target);
                    this.GetMeasureGrid().MouseDown += new MouseButtonEventHandler(this.MeasureGrid_MouseDown);
                    break;
                case 3:
                    this.SetLblMeasureNumber((Label) target);
                    break;
                case 4:
                    this.SetLblMeasureDate((Label) target);
                    break;
                case 5:
                    this.SetLblMeasureType((TextBlock) target);
                    break;
                case 6:
                    this.SetBtnEditMeasure((Button) target);
                    this.GetBtnEditMeasure().Click += new RoutedEventHandler(this.BtnEditMeasure_Click);
                    break;
                case 7:
                    this.SetBtnDeleteMeasure((Button) target);
                    this.GetBtnDeleteMeasure().Click += new RoutedEventHandler(this.BtnDeleteMeasure_Click);
                    break;
                case 8:
                    this.SetGridMailSender((Grid) target);
                    break;
                case 9:
                    this.SetLblRequestTo((Label) target);
                    break;
                case 10:
                    this.SetLblMailSender((TextBlock) target);
                    break;
                case 11:
                    this.SetGridMeasureText((Grid) target);
                    break;
                case 12:
                    this.SetLblMeasureTextHeader((Label) target);
                    break;
                case 13:
                    this.SetLblMeasureText((Label) target);
                    this.GetLblMeasureText().SizeChanged += new SizeChangedEventHandler(this.LblMeasureText_SizeChanged);
                    break;
                case 14:
                    this.SetTxtMeasureText((TextBlock) target);
                    break;
                case 15:
                    this.SetGridMailOut((Grid) target);
                    break;
                case 16:
                    this.SetLinkMailOut((TextBlock) target);
                    break;
                case 17:
                    ((Hyperlink) target).Click += new RoutedEventHandler(this.LinkMailOut_Click);
                    break;
                case 18:
                    this.SetGridMeasureResult((Grid) target);
                    break;
                case 19:
                    this.SetLblMeasureResultHeader((Label) target);
                    break;
                case 20:
                    this.SetLblMeasureResult((Label) target);
                    this.GetLblMeasureResult().SizeChanged += new SizeChangedEventHandler(this.LblMeasureResult_SizeChanged);
                    break;
                case 21:
                    this.SetTxtMeasureResult((TextBlock) target);
                    break;
                case 22:
                    this.SetLinkMailIn((TextBlock) target);
                    break;
                case 23:
                    ((Hyperlink) target).Click += new RoutedEventHandler(this.LinkMailIn_Click);
                    break;
                case 24:
                    this.SetGridMailIn((Grid) target);
                    break;
                case 25:
                    this.SetLbMeasureMailInList((ListBox) target);
                    break;
                default:
                    this.contentLoaded = true;
                    break;
            }
        }
    }
}
