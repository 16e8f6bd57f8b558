/*
 * Handles the result page: searching contacts by a term, choosing which found contacts go to a
 * merge, moving contacts between the found and excluded lists, and opening a contact's details.
 * All commands share one result view model. GoMerge passes the enabled contacts to the merge page,
 * and exclude and restore also edit the merge page's list so the two stay in step. Database calls
 * and the modal window raise MainViewModel's preload flag while they run.
 */
using DuplicateControl.Utilities;
using DuplicateControl.ViewModels;
using DuplicateControl.Views;
using DuplicateControl.Windows;
using System;
using System.Linq;
using System.Windows;
using System.Windows.Input;

namespace DuplicateControl.Commands
{
    public static class ResultPageCommands
    {
        /// <summary>
        /// Read once, when the class is first used; a later replacement of
        /// ResultPageViewModel.ViewModel is not seen by these commands.
        /// </summary>
        private static ResultPageViewModel _viewModel = ResultPageViewModel.ViewModel;

        #region CheckMain

        private static ICommand _checkMain;
        public static ICommand CheckMain
        {
            get
            {
                // Created on first access and cached, so every binding gets the same command
                // instance.
                return _checkMain ?? (_checkMain = new Command(d =>
                {
                    // The parameter's runtime type, e.g. LegalViewModel, decides which contacts
                    // stay enabled: only those of exactly that type, in both the found and
                    // excluded lists, so individuals and legal entities are not enabled together.
                    var type = d.GetType();
                    foreach (var el in _viewModel.Contacts.Concat(_viewModel.ExcludedContacts))
                    {
                        el.IsEnabled = el.GetType() == type;
                    }
                }));
            }

        }
        #endregion

        #region GoMerge

        private static ICommand _goMerge;
        public static ICommand GoMerge
        {
            get
            {
                return _goMerge ?? (_goMerge = new Command(_ =>
                {
                    // A merge needs at least two enabled contacts; with one or none the error is
                    // shown and nothing changes.
                    if (_viewModel.Contacts.Where(el => el.IsEnabled).Count() < 2)
                    {
                        MessageBox.Show(Strings.Page_Result_ErrorMerge);
                        return;
                    }

                    // At least one contact in the found list must be marked as main.
                    if (_viewModel.Contacts.All(el => !el.IsMain))
                    {
                        MessageBox.Show(Strings.Page_Result_ErrorMain);
                        return;
                    }
                    // The merge page gets a new collection of only the enabled contacts, in their
                    // current order, holding the same contact objects.
                    MergePageViewModel.ViewModel.Contacts = new System.Collections.ObjectModel.ObservableCollection<ContactViewModel>(_viewModel.Contacts.Where(el => el.IsEnabled));
                    PageNavigation.NavigatePage.Execute(Application.Current.FindResource(Strings.Page_Merge_Navigate_Key));
                }));
            }
        }

        #endregion

        #region FindCommand

        private static ICommand _findCommand;
        public static ICommand FindCommand
        {
            get
            {
                return _findCommand ?? (_findCommand = new Command(_ => {
                    var term = _viewModel.Term;
                    if (string.IsNullOrEmpty(term))
                    {
                        MessageBox.Show(Strings.Page_Result_EmpryTerm);
                        return;
                    }
                    MainViewModel.ViewModel.IsPreload = true;
                    try
                    {
                    // The results replace the whole found list; a result with IsIndividual false
                    // becomes a LegalViewModel, any other an IndividualViewModel.
                    _viewModel.Contacts = new System.Collections.ObjectModel.ObservableCollection<ContactViewModel>(SELRERA.BLL.ContactSearchController.FindContactsByTerm(DbManager.DbService, term)
                        .Select(c =>
                        {
                            ContactViewModel cvm;
                            if (!c.IsIndividual)
                            {
                                cvm = new LegalViewModel(c);
                            } else
                            {
                                cvm = new IndividualViewModel(c);
                            }

                            return cvm;
                        }).ToArray());
                    // Exclusions from the earlier search are dropped and the term is stored as the
                    // last one searched, only once the search has succeeded.
                    _viewModel.ExcludedContacts.Clear();
                    _viewModel.LastTerm = term;
                    }
                    finally
                    {
                    // The preload flag is cleared even if the search throws.
                    MainViewModel.ViewModel.IsPreload = false;
                    }

                }));
            }
        }

        #endregion

        #region ExcludeCommand

        private static ICommand _excludeCommand;
        public static ICommand ExcludeCommand
        {
            get
            {
                return _excludeCommand ?? (_excludeCommand = new Command(d =>
                {
                    var el = d as ContactViewModel;
                    // Moves the contact from the found list to the excluded list and out of the
                    // merge list, and clears its main mark so an excluded contact cannot stay
                    // main.
                    _viewModel.ExcludedContacts.Add(el);
                    _viewModel.Contacts.Remove(el);
                    MergePageViewModel.ViewModel.Contacts.Remove(el);
                    el.IsMain = false;
                }));
            }
        }

        #endregion
        #region ShowExcludedCommand

        private static ICommand _showExcludedCommand;
        public static ICommand ShowExcludedCommand
        {
            get
            {
                return _showExcludedCommand ?? (_showExcludedCommand = new Command(_ =>
                {
                    // The flag stays raised while the modal excluded-contacts window is open,
                    // since ShowDialog blocks until it closes.
                    MainViewModel.ViewModel.IsPreload = true;
                    var window = new ExtendedContacts();
                    window.ShowDialog();
                    MainViewModel.ViewModel.IsPreload = false;
                }));
            }
        }

        #endregion
        #region RestoreExcludedCommand

        private static ICommand _restoreExcludedCommand;
        public static ICommand RestoreExcludedCommand
        {
            get
            {
                return _restoreExcludedCommand ?? (_restoreExcludedCommand = new Command(d =>
                {
                    var el = d as ContactViewModel;
                    // Reverses an exclusion: the contact goes back to the end of both the found
                    // and merge lists, with its main mark still cleared.
                    _viewModel.Contacts.Add(el);
                    MergePageViewModel.ViewModel.Contacts.Add(el);
                    _viewModel.ExcludedContacts.Remove(el);
                }));
            }
        }
        #endregion

        #region MoreCommand

        private static ICommand _moreCommand;
        public static ICommand MoreCommand
        {
            get
            {
                return _moreCommand ?? (_moreCommand = new Command(d =>
                {
                    // The preload flag covers the database call; it is reset even if the call
                    // throws.
                    MainViewModel.ViewModel.IsPreload = true;
                    try
                    {
                    var el = d as ContactViewModel;
                    // The contact's model is replaced by the fuller record from the database, then
                    // shown on an information page with only an OK button, bound to the same view
                    // model.
                    var buffModel = el.Contact;
                    el.Contact = SELRERA.BLL.ContactSearchController.MoreContactInfo(DbManager.DbService, buffModel);
                    var wnd = new ContactInfoPage(MessageBoxButton.OK)
                    {
                        DataContext = el
                    };
                    PageNavigation.NavigatePage.Execute(wnd);
                    }
                    finally
                    {
                    MainViewModel.ViewModel.IsPreload = false;
                    }
                }));
            }
        }
        #endregion

    }
}
