/*
 * Acts as the script object of the relative-properties web form. The page reads the
 * RelativePersonModel as JSON, asks the controller to edit an address, to get search options and
 * to look up subdivisions, and posts the edited data back through SaveData. View is assigned by
 * FormRelativeProps and is used to call back into the page or to close it.
 */
using System;
using System.Threading;
using System.Threading.Tasks;
using System.Runtime.InteropServices;
using System.Resources;
using System.Windows.Forms;
using OBVEVO.Domain.PassportDocument;
using Newtonsoft.Json;
using GARTARO.Debtor.Seed.Interfaces;
using GARTARO.Debtor.Seed.Model;
using OBVEVO.Domain.Address;

namespace GARTARO.Debtor.Main.DebtorFamily.Forms
{
    [ComVisible(true)]
    public class RelativePropsExternal : IRelativePropsExternal
    {
        private IRelativePropsController _controller;

        #region Свойства (IRelativePropsExternal)

        /// <summary>
        /// Replaced as a whole by SaveData, so callers that held the old instance keep the unsaved
        /// data.
        /// </summary>
        public GARTARO.Debtor.Seed.Model.RelativePersonModel Model { get; private set; }

        #endregion

        #region Конструкторы, деструкторы

        public RelativePropsExternal(IRelativePropsController controller,
                                        GARTARO.Debtor.Seed.Model.RelativePersonModel model)
        {
            _controller = controller;
            Model = model;
        }

        #endregion

        #region Методы (IRelativePropsExternal)

        public IWebForm View { get; set; }

        public void CloseForm()
        {
            View?.Close();
        }

        /// <summary>
        /// Returns a new task id at once, and the page waits for a later callback carrying that id.
        /// The edit runs on the caller's synchronization context, so this method must be called
        /// from a thread that has one, such as the UI thread. If the controller throws,
        /// window.externalObj.fail receives the id and the base exception message. Otherwise
        /// window.externalObj.success receives the id and the address as JSON. Empty or null input
        /// starts from a blank Address.
        /// </summary>
        public string EditAddress(string addressJSON)
        {
            Guid taskId = Guid.NewGuid();

            Address address = new Address();

            if (!string.IsNullOrEmpty(addressJSON))
            {
                address = JsonConvert.DeserializeObject<Address>(addressJSON);
            }

            Task.Factory.StartNew(() =>
            {
                return _controller.EditAddress(address);
            }, 
            CancellationToken.None,
            TaskCreationOptions.None, 
            TaskScheduler.FromCurrentSynchronizationContext()).
            ContinueWith((Task<Address> t) =>
            {
                if (t.IsFaulted)
                {
                    View.InvokeScript("window.externalObj.fail", taskId.ToString(), t.Exception.GetBaseException().Message);
                    return;
                }
                View.InvokeScript("window.externalObj.success", taskId.ToString(), JsonConvert.SerializeObject(t.Result));
            });

            return taskId.ToString();
        }

        public string GetViewContent()
        {
            return JsonConvert.SerializeObject(Model);
        }

        /// <summary>
        /// Replaces Model with the posted JSON and gives it a fresh Id when none was sent. A
        /// Relationship of None drops the certificate.
        /// </summary>
        public void SaveData(string relativePropsJSON)
        {
            Model = JsonConvert.DeserializeObject<GARTARO.Debtor.Seed.Model.RelativePersonModel>(relativePropsJSON);
            if (Model.Id == null)
                Model.Id = Guid.NewGuid();

            if (Model.Relationship == OBVEVO.Domain.DebtorFamily.RelationshipType.None)
                Model.Certificate = null;

            // Setting DialogResult on a form shown with ShowDialog also closes it.
            Form form = View as Form;
            if (form != null)
                form.DialogResult = DialogResult.OK;
        }

        public string GetSearchOptions()
        {
            return _controller.GetSearchOptions();
        }

        /// <summary>
        /// Passes code through unchanged; null is the default.
        /// </summary>
        public string GetSubdivisionByQuery(string query, string code = null)
        {
            return JsonConvert.SerializeObject(_controller.GetSubdivisionByQuery(query, code));
        }

        #endregion
    }
}
