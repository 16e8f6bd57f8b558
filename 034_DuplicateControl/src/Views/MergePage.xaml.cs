using System.Collections.Generic;
using System.Windows.Controls;
using System.Windows.Input;
using DuplicateControl.Commands;
using DuplicateControl.ViewModels;

namespace DuplicateControl.Views
{
    /// <summary>
    /// Records to merge side by side; a click on a value takes it into the resulting record.
    /// </summary>
    public partial class MergePage : Page
    {
        public MergePage()
        {
            InitializeComponent();
        }

        private void Value_Click(object sender, MouseButtonEventArgs e)
        {
            var textBlock = (TextBlock)sender;
            MergePageCommands.SetValueCommand.Execute(new KeyValuePair<string, object>((string)textBlock.Tag, textBlock));
            var result = MergePageViewModel.ViewModel.ResultModel;
            if (result != null) { result.Contact = result.Contact; }
        }
    }
}
