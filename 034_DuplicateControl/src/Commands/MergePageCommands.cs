/*
 * Builds one merged contact from a set of duplicates. SetValueCommand copies a single named
 * ContactModel property from the contact behind a clicked TextBlock onto the merge page's result
 * contact. MergeContacts reloads full info for the result and the listed contacts, folds their
 * grouped links into the result by key, and then navigates to a ContactInfoPage bound to the
 * result model.
 */
using SELRERA.BLL;
using SELRERA.Entity.Entities;
using DuplicateControl.Utilities;
using DuplicateControl.ViewModels;
using DuplicateControl.Views;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

namespace DuplicateControl.Commands
{
    public static class MergePageCommands
    {
        private static MergePageViewModel ViewModel = MergePageViewModel.ViewModel;

        private static ICommand setValueCommand;
        public static ICommand SetValueCommand =>
            setValueCommand ?? (setValueCommand = new Command(c =>
            {
                try
                {
                    // The parameter must be a pair of property name and clicked TextBlock;
                    // anything else is ignored without a message.
                    if (!(c is KeyValuePair<string, object>))
                        return;

                    var pair = (KeyValuePair<string, object>)c;
                    var key = pair.Key;
                    var tbox = pair.Value as TextBlock;

                    // The source contact is the first item of the TextBlock's binding group, and a
                    // null TextBlock or another item type leaves the result unchanged.
                    if (tbox?.BindingGroup.Items[0] is ContactViewModel item)
                    {
                        var contact = item.Contact;
                        var prop = typeof(ContactModel).GetProperty(key);

                        if (prop != null)
                        {
                            var value = prop.GetValue(contact, null);
                            prop.SetValue(ViewModel.ResultModel.Contact, value, null);
                        }
                    }
                }
                catch (Exception ex)
                {
                    App.Logger.Error(ex);
                    MessageBox.Show(Localization.StringResources.GetString17() + ex.Message);
                }
            }));

        private static ICommand mergeContacts;
        public static ICommand MergeContacts =>
            mergeContacts ?? (mergeContacts = new Command(_ =>
            {
                // The preload flag is cleared after the catch block, so it is reset even when
                // loading or merging fails.
                MainViewModel.ViewModel.IsPreload = true;

                try
                {
                    var result = SELRERA.BLL.ContactSearchController.MoreContactInfo(DbManager.DbService, ViewModel.ResultModel.Contact);
                    ViewModel.ResultModel.Contact = result;

                    // Contacts sharing the result's ContactId are skipped, so the result's own
                    // links are not merged into themselves.
                    foreach (ContactModel item in ViewModel.Contacts.Select(c =>
                                                SELRERA.BLL.ContactSearchController.MoreContactInfo(DbManager.DbService, c.Contact)).Where(c => c.ContactId != result.ContactId))
                    {
                        foreach (var group in item.GroupedLinks)
                        {
                            if (!result.GroupedLinks.Any(c => c.Key == group.Key))
                            {
                                result.GroupedLinks.Add(group);
                            }
                            else
                            {
                                // A key already present gets its group replaced by one holding the
                                // old items plus new ones not yet contained, e.g. old {a,b} and
                                // new {b,c} give {a,b,c}, moved to the end of the list.
                                var old = result.GroupedLinks.FirstOrDefault(c => c.Key == group.Key);
                                var addedList = old.ToList();

                                addedList.AddRange(group.Where(c => !addedList.Contains(c)));
                                result.GroupedLinks.Remove(old);
                                result.GroupedLinks.AddRange(addedList.GroupBy(g => group.Key));
                            }
                        }
                    }

                    var model = new ContactInfoPage(MessageBoxButton.YesNo)
                    {
                        DataContext = ViewModel.ResultModel
                    };

                    PageNavigation.NavigatePage.Execute(model);
                }
                catch (Exception ex)
                {
                    App.Logger.Error(ex);
                    MessageBox.Show(Localization.StringResources.GetString17() + ex.Message);
                }

                MainViewModel.ViewModel.IsPreload = false;
            }));
    }
}
