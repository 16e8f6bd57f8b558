/*
 * A WPF date picker that pairs a calendar with an external TextBox assigned through the TargetBox
 * dependency property. Text typed into the box is parsed with the configurable date format to keep
 * the calendar's selection and visible month in step. Picking a date writes it back in that format
 * and sets IsOpen to false. OnTargetBoxChanged moves the text and focus handlers from the old box
 * to the new one. IsOpen is also cleared once keyboard focus has left the picker, the box and the
 * calendar.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Imaging;
using System.Globalization;
using System.IO;
using System.Resources;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media.Imaging;
using App.Core2;
using App.Resources;

namespace OBVEVO.Common.CS.UI.Controls
{
    /// <summary>
    /// Логика взаимодействия для DatePickerWPF.xaml
    /// </summary>
    public partial class DatePickerWPF : UserControl
    {
        /// <summary>
        /// Assigning a box runs OnTargetBoxChanged, which wires the handlers below; nothing is
        /// wired until a box is set.
        /// </summary>
        public static readonly DependencyProperty TargetBoxProperty = DependencyProperty.Register(StringTable.ME(), typeof(TextBox), typeof(DatePickerWPF), new PropertyMetadata(null, OnTargetBoxChanged));
        public static readonly DependencyProperty SelectedDateProperty = DependencyProperty.Register(StringTable.Me(), typeof(DateTime?), typeof(DatePickerWPF));
        public static readonly DependencyProperty IsOpenProperty = DependencyProperty.Register(StringTable.MF(), typeof(bool), typeof(DatePickerWPF), new PropertyMetadata(false));
        /// <summary>
        /// The same format both writes and parses the text. Changing it through SetDateFormat does
        /// not re-parse text already in the box.
        /// </summary>
        private string dateFormat = StringTable.ci();

        public DatePickerWPF()
        {
            this.InitializeComponent();
        }

        public string GetDateFormat()
        {
            return this.dateFormat;
        }

        public void SetDateFormat(string value)
        {
            this.dateFormat = value;
        }

        [Bindable(BindableSupport.Yes, BindingDirection.TwoWay)]
        public TextBox TargetBox
        {
            get
            {
                return (TextBox)GetValue(DatePickerWPF.TargetBoxProperty);
            }
            set
            {
                SetValue(DatePickerWPF.TargetBoxProperty, value);
            }
        }

        [Bindable(BindableSupport.Yes, BindingDirection.TwoWay)]
        public DateTime? SelectedDate
        {
            get
            {
                return (DateTime?)GetValue(DatePickerWPF.SelectedDateProperty);
            }
            set
            {
                SetValue(DatePickerWPF.SelectedDateProperty, value);
            }
        }

        [Bindable(BindableSupport.Yes, BindingDirection.TwoWay)]
        public bool IsOpen
        {
            get
            {
                return (bool)GetValue(DatePickerWPF.IsOpenProperty);
            }
            set
            {
                SetValue(DatePickerWPF.IsOpenProperty, value);
            }
        }

        private void OnIconLoaded(object sender, RoutedEventArgs e)
        {
            System.Windows.Controls.Image image = sender as System.Windows.Controls.Image;
            // Loads the same bitmap resource the WinForms CalendarButton uses, through that type's
            // resources, and converts it for WPF.
            ResourceManager resourceManager = new ResourceManager(typeof(CalendarButton));
            Bitmap bitmap = (Bitmap)resourceManager.GetObject(StringTable.MC());
            image.Source = ToBitmapImage(bitmap);
        }

        private void OnCalendarSelectedDatesChanged(object sender, SelectionChangedEventArgs e)
        {
            // A cleared selection writes nothing, but the picker still closes.
            if (this.PickerCalendar.SelectedDate.HasValue)
                this.TargetBox.Text = this.PickerCalendar.SelectedDate.Value.ToString(this.GetDateFormat());
            this.IsOpen = false;
        }

        private static void OnTargetBoxChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            if (d is DatePickerWPF newDatePicker)
            {
                TextBox oldValue = e.OldValue as TextBox;
                // Unhooking the previous box first stops a replaced box from still driving this
                // picker.
                if (oldValue != null)
                {
                    oldValue.TextChanged -= new TextChangedEventHandler(newDatePicker.OnTargetTextChanged);
                    oldValue.IsKeyboardFocusWithinChanged -= new DependencyPropertyChangedEventHandler(newDatePicker.OnFocusWithinChanged);
                }
                TextBox newValue = e.NewValue as TextBox;
                if (newValue == null)
                    return;
                newValue.TextChanged += new TextChangedEventHandler(newDatePicker.OnTargetTextChanged);
                newValue.IsKeyboardFocusWithinChanged += new DependencyPropertyChangedEventHandler(newDatePicker.OnFocusWithinChanged);
            }
        }

        private void OnTargetTextChanged(object sender, TextChangedEventArgs e)
        {
            if (!(sender is TextBox textBox))
                return;
            // Exact parse with the invariant culture. Any text that does not match the format
            // exactly, an empty box included, takes the else branch.
            if (DateTime.TryParseExact(textBox.Text, this.GetDateFormat(), (IFormatProvider)CultureInfo.InvariantCulture, DateTimeStyles.None, out DateTime result))
            {
                this.PickerCalendar.SelectedDate = new DateTime?(result);
                // DisplayDate moves the calendar to the parsed month.
                this.PickerCalendar.DisplayDate = result;
            }
            else
            {
                this.PickerCalendar.SelectedDate = new DateTime?();
                // A failed parse clears the selection and shows the current month.
                this.PickerCalendar.DisplayDate = DateTime.Now;
            }
        }

        private void OnFocusWithinChanged(object sender, DependencyPropertyChangedEventArgs e)
        {
            // Closes only when focus is outside all three: the picker, the target box and the
            // calendar. Moving focus between them keeps it open. TargetBox must be set when this
            // runs.
            if (this.IsKeyboardFocusWithin || this.TargetBox.IsKeyboardFocusWithin || this.PickerCalendar.IsKeyboardFocusWithin)
                return;
            this.IsOpen = false;
        }

        protected override void OnIsKeyboardFocusWithinChanged(DependencyPropertyChangedEventArgs e)
        {
            // Routes the picker's own focus changes through the same check before the base
            // handling.
            this.OnFocusWithinChanged((object)this, e);
            base.OnIsKeyboardFocusWithinChanged(e);
        }

        private static System.Windows.Media.Imaging.BitmapImage ToBitmapImage(Bitmap bitmap)
        {
            using (MemoryStream memoryStream = new MemoryStream())
            {
                // Re-encodes the GDI+ bitmap as PNG in memory so WPF can decode it.
                bitmap.Save((Stream)memoryStream, ImageFormat.Png);
                // Rewinds so the decoder reads from the start, not from the end just written.
                memoryStream.Position = 0L;
                System.Windows.Media.Imaging.BitmapImage bitmapImage = new System.Windows.Media.Imaging.BitmapImage();
                bitmapImage.BeginInit();
                // OnLoad decodes during EndInit, so the image no longer needs the stream once the
                // using block disposes it.
                bitmapImage.CacheOption = BitmapCacheOption.OnLoad;
                bitmapImage.StreamSource = (Stream)memoryStream;
                bitmapImage.EndInit();
                // Freezing makes the image read-only and usable from other threads.
                bitmapImage.Freeze();
                return bitmapImage;
            }
        }
    }
}
