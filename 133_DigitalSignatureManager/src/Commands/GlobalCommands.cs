/*
 * Supplies shared window and browser commands, each built on first access and cached in a private
 * static property so later reads return the same instance.
 */
using System;
using System.Diagnostics;
using System.Windows;
using System.Windows.Input;

namespace DigitalSignatureManager.Commands
{
    public static class GlobalCommands
    {
        private static ICommand _openWindowCommand { get; set; } = null;
        private static ICommand _closeWindowCommand { get; set; } = null;
        private static ICommand _openUrlInBrowser { get; set; } = null;

        public static ICommand OpenWindow => _openWindowCommand ??
                   (_openWindowCommand = new Command(j =>
                   {
                       // Only a Type deriving from Window is acted on, and any other parameter
                       // does nothing; Activator needs a public parameterless constructor, and
                       // ShowDialog blocks until the new window closes.
                       if (j is Type t && typeof(Window).IsAssignableFrom(t))
                       {
                           Window window = (Window)Activator.CreateInstance(t);
                           window.ShowDialog();
                       }
                   }));

        public static ICommand CloseWindow => _closeWindowCommand ??
                  (_closeWindowCommand = new Command(j =>
                  {
                      if (j is System.Windows.Window window)
                      {
                          window.Close();
                      }
                  }));

        public static ICommand OpenUrlInBrowser => _openUrlInBrowser ??
                  (_openUrlInBrowser = new Command(s =>
                  {
                      if (s is string link)
                      {
                          // Only absolute http or https links pass; a relative path or an ftp
                          // link, for instance, throws UriFormatException.
                          if (!Uri.TryCreate(link, UriKind.Absolute, out Uri resultUri)
                              || (resultUri.Scheme != Uri.UriSchemeHttp && resultUri.Scheme != Uri.UriSchemeHttps))
                          {
                              throw new UriFormatException();
                          }
                          // The original string, not the parsed Uri, is passed to the process as
                          // its file name.
                          ProcessStartInfo processStartInfo = new ProcessStartInfo(link);
                          Process.Start(processStartInfo);
                      }
                      else
                      {
                          // A null or non-string parameter throws, with an ArgumentNullException
                          // as the inner exception.
                          throw new Exception("Ссылка недоступна.", new ArgumentNullException());
                      }
                  }));
    }
}
