/*
 * Drives the register dialog and the per-procedure publication editor through static methods and
 * static state. ShowRegister stores a manager filter, loads the procedures and opens
 * RegisterWebForm. That form calls SetCurrentRegister and then OpenPublicationEditor, which fills
 * empty fields from the stored request before showing MassMediaPublicationForm. OnPublicationSaved
 * saves each record and either closes the editor or loads the next procedure of the package into
 * it. The filter and the defaults persist between calls until overwritten.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using App.Calendar2;
using App.Data4;
using App.Forms;

namespace Dialogs
{
    public class RegisterManager
    {
        /// <summary>
        /// Newspaper number and date from the last request given to SetCurrentRegister, used as
        /// defaults in CreateMassProps.
        /// </summary>
        private static string intBinaryFormulationNumber;
        private static DateTime intPublishDate;
        /// <summary>
        /// Manager filter; Guid.Empty means no filtering in GetEntries and GetRegisterEntries.
        /// </summary>
        private static Guid massiveGuid;

        public static void ShowRegister(Guid aOwnerId, Guid aMassiveGuid = default(Guid), IWin32Window aOwner = null)
        {
            massiveGuid = aMassiveGuid;
            List<ProcedureDetail> simpleMessagesFromKoms = GetEntries();
            RegisterWebForm kommersantFrm = new RegisterWebForm(aOwnerId, simpleMessagesFromKoms);
            kommersantFrm.ShowDialog(aOwner);
        }

        public static PublicationRecord OpenPublicationEditor(Guid aId, Guid aOtherId, List<ProcedureDetail> aSimpleMessages = null, IWin32Window aOwner = null, bool aIsPackage = false)
        {
            var result = CreateMassProps(aId, aIsPackage);
            if (result == null)
            {
                return null;
            }
            MassMediaPublicationForm massFrm;
            if (aSimpleMessages == null)
            {
                massFrm = new MassMediaPublicationForm(result, aOtherId);
            }
            else
            {
                // Only procedures lacking a publication date, number or newspaper go to the
                // editor; if more than one remains, the form works as a package.
                var Messages = aSimpleMessages.Where(sm => sm.PublicationDate == default(DateTime)
                    || string.IsNullOrEmpty(sm.PublicationNumber)
                    || string.IsNullOrEmpty(sm.PublicationNewspaper)).ToList();
                massFrm = new MassMediaPublicationForm(result, aOtherId, Messages);
            }
            massFrm.AddSaved(OnPublicationSaved);
            // DocumentCode.DS processing runs only when the user confirmed and a newspaper number
            // is set.
            if (massFrm.ShowDialog(aOwner) == DialogResult.OK && !string.IsNullOrEmpty(massFrm.HookContextMenu().NewspaperNumber))
            {
                ControlPersonCache.A().ProcessById(DbConnectionManager.Connection, aId, DocumentCode.DS, null);
            }
            massFrm.RemoveSaved(OnPublicationSaved);
            if(massFrm.DialogResult == DialogResult.OK)
            {
                return massFrm.HookContextMenu();
            }
            return null;
        }

        private static PublicationRecord CreateMassProps(Guid aId, bool aIsNew = false)
        {
            PublicationRecord props = PublicationService.GetPublication(aId);
            // With aIsNew the record is returned as loaded, possibly null and without defaults;
            // OpenPublicationEditor passes its aIsPackage here.
            if (aIsNew)
            {
                return props;
            }

            if (props != null)
            {
                if (props.PublicationDate == default(DateTime))
                {
                    // In effect copies intPublishDate, which is itself the default when no request
                    // has set it.
                    props.PublicationDate = intPublishDate != default(DateTime) ? intPublishDate : default(DateTime);
                }
                if (string.IsNullOrWhiteSpace(props.NewspaperNumber))
                {
                    // An empty stored number becomes null; before SetCurrentRegister has ever run,
                    // the field is null and that null is copied.
                    props.NewspaperNumber = intBinaryFormulationNumber != string.Empty ? intBinaryFormulationNumber : null;
                }
                return props;
            }
            return null;
        }

        public static void SetCurrentRegister(SearchRequest aMessage)
        {
            // A null request or null Filters resets both defaults, setting the number to an empty
            // string.
            intBinaryFormulationNumber = aMessage != null && aMessage.Filters != null ? aMessage.Filters.A : string.Empty;
            intPublishDate = aMessage != null && aMessage.Filters != null ? aMessage.Filters.a : default(DateTime);
        }

        public static void OnPublicationSaved(object aForm, PublicationSavedEventArgs e)
        {
            MassMediaPublicationForm form = (MassMediaPublicationForm)aForm;
            PublicationService.SavePublication(e.GetPublication(), default(Guid));

            // GetIsSelected holds the flag ApplyJson received, not the form's package state; when
            // it is false the dialog closes with OK.
            if (!e.GetIsSelected())
            {
                form.DialogResult = DialogResult.OK;
                return;
            }

            // Drops the saved procedure and loads the first remaining one into the form. With A, B
            // and C, saving A leaves B and C, so the form stays a package; saving B leaves only C,
            // so the next state is single.
            var restMessages = e.Entries.Where(sm => sm.Id != e.GetPublication().ManprocId).ToList();
            bool isPackage = restMessages.Count > 1;
            PublicationRecord nextProps = CreateMassProps(restMessages[0].Id, false);
            form.SetPublication(nextProps, isPackage, restMessages);
        }

        public static List<ProcedureDetail> GetEntries()
        {
            List<ProcedureDetail> bankruptMessages = RecordRepository.GetSubscriptions();
            if (massiveGuid != default(Guid))
            {
                bankruptMessages.RemoveAll(sm => sm.ManagerId != massiveGuid);
            }
            return bankruptMessages;
        }

        public static List<ProcedureDetail> GetRegisterEntries(SearchRequest aRequest)
        {
            List<ProcedureDetail> bankruptMessages = RecordRepository.GetSubscriptionsFiltered(aRequest.Filters);
            if (massiveGuid != default(Guid))
            {
                bankruptMessages.RemoveAll(sm => sm.ManagerId != massiveGuid);
            }
            return FilterEntries(aRequest.Query, bankruptMessages);
        }

        /// <summary>
        /// Empty text returns the same list instance. Names match ignoring case, while Inn and
        /// PublicationNumber match only with the exact casing given.
        /// </summary>
        public static List<ProcedureDetail> FilterEntries(string aText, List<ProcedureDetail> aMessages)
        {
            if (string.IsNullOrEmpty(aText))
            {
                return aMessages;
            }
            return aMessages.Where(sm =>
                (sm.ProcedureFullname != null && sm.ProcedureFullname.ToLower().Contains(aText.ToLower()))
                || (sm.ProcedureShortname != null && sm.ProcedureShortname.ToLower().Contains(aText.ToLower()))
                || (sm.ManagerName != null && sm.ManagerName.ToLower().Contains(aText.ToLower()))
                || (sm.Inn != null && sm.Inn.Contains(aText))
                || (sm.PublicationNumber != null && sm.PublicationNumber.Contains(aText))).ToList();
        }
    }
}
