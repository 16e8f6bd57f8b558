namespace DuplicateControl.ViewModels
{
    /// <summary>
    /// Main window: the search phrase of the start page and the busy flag.
    /// </summary>
    public class MainViewModel : BaseViewModel
    {
        private string term;
        private bool isPreload;

        public static MainViewModel ViewModel { get; } = new MainViewModel();

        public string Term { get => term; set => Set(ref term, value); }

        public bool IsPreload { get => isPreload; set => Set(ref isPreload, value); }
    }
}
