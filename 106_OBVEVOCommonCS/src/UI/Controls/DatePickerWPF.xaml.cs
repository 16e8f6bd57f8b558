/*
 * A code-behind for a calendar picker that works with an external TextBox given through Target,
 * rather than owning the text itself. Text typed in the target is parsed with DateStringFormat
 * into the calendar's selection, and picking a day writes the formatted date back into the target.
 * IsCalendarOpen is set to false after a pick, or when keyboard focus leaves this control, the
 * target and the calendar all at once.
 */
using System;
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media.Imaging;
using Bitmap = System.Drawing.Bitmap;

namespace OBVEVO.Common.CS.UI.Controls
{
    /// <summary>
    /// Interaction logic for DatePickerWPF.xaml
    /// </summary>
    public partial class DatePickerWPF : UserControl
    {
        public DatePickerWPF()
        {
            InitializeComponent();
        }
        /// <summary>
        /// OnTargetChanged moves the text and focus handlers from the old box to the new one
        /// whenever this property changes.
        /// </summary>
        public static readonly DependencyProperty TargetProperty = DependencyProperty.Register(nameof(Target), typeof(TextBox), typeof(DatePickerWPF), new PropertyMetadata(null, OnTargetChanged));
        [Bindable(true, BindingDirection.TwoWay)]
        public TextBox Target
        {
            get => (TextBox)GetValue(TargetProperty);
            set => SetValue(TargetProperty, value);
        }

        /// <summary>
        /// Used both to format a picked day and to parse typed text. Parsing is exact and uses the
        /// invariant culture, so text with single-digit parts or another separator fails the parse.
        /// </summary>
        public string DateStringFormat { get; set; } = "dd.MM.yyyy";

        public static readonly DependencyProperty SelectedDateProperty = DependencyProperty.Register("SelectedDate", typeof(DateTime?), typeof(DatePickerWPF), new PropertyMetadata(null));
        [Bindable(true, BindingDirection.TwoWay)]
        public DateTime? SelectedDate
        {
            get => (DateTime?)GetValue(SelectedDateProperty);
            set => SetValue(SelectedDateProperty, value);
        }

        /// <summary>
        /// This code-behind only ever sets IsCalendarOpen to false, after a pick or when focus has
        /// left everything involved.
        /// </summary>
        public static readonly DependencyProperty IsCalendarOpenProperty = DependencyProperty.Register("IsCalendarOpen", typeof(bool), typeof(DatePickerWPF), new PropertyMetadata(false));
        [Bindable(true, BindingDirection.TwoWay)]
        public bool IsCalendarOpen
        {
            get => (bool)GetValue(IsCalendarOpenProperty);
            set => SetValue(IsCalendarOpenProperty, value);
        }

        private void CalendarImage_Loaded(object sender, RoutedEventArgs e)
        {
            // The icon is read from the resources of the DatePickerWF type under the key
            // "PictureBox1.Image". It is then converted from a System.Drawing bitmap into a WPF
            // image source.
            var image = sender as System.Windows.Controls.Image;
            var resources = new System.Resources.ResourceManager(typeof(DatePickerWF));
            var bitmap = (Bitmap)resources.GetObject("PictureBox1.Image");
            image.Source = BitmapToBitmapImage(bitmap);
        }

        //Calendar
        private void Calendar_SelectedDatesChanged(object sender, SelectionChangedEventArgs e)
        {
            if (Calendar.SelectedDate.HasValue)
            {
                // Writing the text raises the target's TextChanged, and Target_TextChanged parses
                // it back with the same format. That round trip reselects the same day. A cleared
                // selection leaves the target text as it is.
                Target.Text = Calendar.SelectedDate.Value.ToString(DateStringFormat);
            }
            IsCalendarOpen = false;
        }

        private static void OnTargetChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            if (d is DatePickerWPF datePicker)
            {
                if (e.OldValue is TextBox oldTarget)
                {
                    // The old box is detached first, so a replaced text box no longer drives this
                    // picker's calendar.
                    oldTarget.TextChanged -= datePicker.Target_TextChanged;
                    oldTarget.IsKeyboardFocusWithinChanged -= datePicker.Calendar_IsKeyboardFocusWithinChanged;
                }
                if (e.NewValue is TextBox newTarget)
                {
                    newTarget.TextChanged += datePicker.Target_TextChanged;
                    // The focus handler is attached to the text box as well, so focus leaving the
                    // text box can also close the calendar.
                    newTarget.IsKeyboardFocusWithinChanged += datePicker.Calendar_IsKeyboardFocusWithinChanged;
                }
            }
        }

        private void Target_TextChanged(object sender, TextChangedEventArgs e)
        {
            if (sender is TextBox t)
            {
                
                // Exact parse against DateStringFormat. When it fails, the selection is cleared
                // and the calendar shows the current month.
                if (DateTime.TryParseExact(t.Text, this.DateStringFormat, System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.None, out var date))
                {
                    Calendar.SelectedDate = date;
                    Calendar.DisplayDate = date;
                }
                else
                {
                    Calendar.SelectedDate = null;
                    Calendar.DisplayDate = DateTime.Now;
                }
            }
        }

        private void Calendar_IsKeyboardFocusWithinChanged(object sender, DependencyPropertyChangedEventArgs e)
        {
            // The calendar closes only when none of the three has keyboard focus. Moving focus
            // from the text box into the calendar therefore keeps it open.
            if (!this.IsKeyboardFocusWithin && !Target.IsKeyboardFocusWithin && !Calendar.IsKeyboardFocusWithin)
            {
                this.IsCalendarOpen = false;
            }
        }

        protected override void OnIsKeyboardFocusWithinChanged(DependencyPropertyChangedEventArgs e)
        {
            // Sends this control's own focus changes through the same three-way check that is used
            // for the target's focus changes.
            Calendar_IsKeyboardFocusWithinChanged(this, e);
            base.OnIsKeyboardFocusWithinChanged(e);
        }

        private static BitmapImage BitmapToBitmapImage(Bitmap bitmap)
        {
            using (var memory = new System.IO.MemoryStream())
            {
                // The bitmap is saved as PNG into memory and rewound, so the BitmapImage can
                // decode it from the start.
                bitmap.Save(memory, System.Drawing.Imaging.ImageFormat.Png);
                memory.Position = 0;

                var bitmapImage = new BitmapImage();
                bitmapImage.BeginInit();
                // OnLoad reads the whole stream during EndInit, which lets the using block dispose
                // the stream after the return. Freeze makes the image read-only and usable from
                // other threads.
                bitmapImage.CacheOption = BitmapCacheOption.OnLoad;
                bitmapImage.StreamSource = memory;
                bitmapImage.EndInit();
                bitmapImage.Freeze();
                return bitmapImage;
            }
        }
    }
}
