using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;

namespace DSM.Controls.Windows
{
    /// <summary>
    /// Modal message window of the application: the text in a styled frame and a row of buttons.
    /// Any button runs its action and closes the message.
    /// </summary>
    public static class Message
    {
        private static Window current;

        /// <summary>Window the messages are shown over.</summary>
        public static Window OwnerWindow { get; set; }

        /// <summary>Shows the text with one "OK" button.</summary>
        public static void Alert(string text, Style buttonStyle, Style frameStyle)
        {
            Alert(text, new[] { new AlertButton { Content = "OK", Style = buttonStyle } }, frameStyle);
        }

        /// <summary>Shows the text with the given buttons.</summary>
        public static void Alert(string text, IEnumerable<AlertButton> buttons, Style frameStyle)
        {
            var panel = new StackPanel { Margin = new Thickness(10) };
            panel.Children.Add(new ContentControl
            {
                Style = frameStyle,
                Content = new TextBlock { Text = text, TextWrapping = TextWrapping.Wrap }
            });
            var row = new StackPanel { Orientation = Orientation.Horizontal, HorizontalAlignment = HorizontalAlignment.Right };
            foreach (var button in buttons)
            {
                var b = button;
                b.Click += (s, e) =>
                {
                    b.Action?.Invoke();
                    CloseMessage();
                };
                row.Children.Add(b);
            }
            panel.Children.Add(row);
            var window = new Window
            {
                Content = panel,
                SizeToContent = SizeToContent.WidthAndHeight,
                ResizeMode = ResizeMode.NoResize,
                WindowStartupLocation = WindowStartupLocation.CenterOwner,
                Title = OwnerWindow?.Title ?? string.Empty
            };
            if (OwnerWindow != null && OwnerWindow.IsLoaded) { window.Owner = OwnerWindow; }
            current = window;
            window.ShowDialog();
            if (current == window) { current = null; }
        }

        /// <summary>Shows the exception's message with one "OK" button.</summary>
        public static void Error(Exception ex, Style buttonStyle, Style frameStyle)
        {
            Alert(ex.Message, buttonStyle, frameStyle);
        }

        /// <summary>Brings the open message, else the owner window, to the front.</summary>
        public static void ActivateCurrent()
        {
            (current ?? OwnerWindow)?.Activate();
        }

        /// <summary>Closes the open message, if any.</summary>
        public static void CloseMessage()
        {
            var window = current;
            current = null;
            window?.Close();
        }
    }
}
