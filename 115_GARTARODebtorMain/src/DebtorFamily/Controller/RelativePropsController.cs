/*
 * Shows a modal HTML-backed form for editing a relative person and passes address editing,
 * subdivision search and search-option requests to an injected bridge. EditRelativePerson wraps
 * this controller and the model in RelativePropsExternal for the form, then returns that wrapper's
 * model only when the dialog ends with OK.
 */
using GARTARO.Debtor.Main.DebtorFamily.Forms;
using GARTARO.Debtor.Seed.Interfaces;
using GARTARO.Debtor.Seed.Model;
using OBVEVO.Domain.Address;
using OBVEVO.Domain.PassportDocument;
using System;
using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;

namespace GARTARO.Debtor.Main.DebtorFamily.Controller
{
    internal class RelativePropsController : IRelativePropsController
    {
        private const string PATH_TO_FORM = "relativeProps.index.html";
        private IRelativePropsBridge _bridge;
        private readonly IWin32Window _owner;

        public RelativePropsController(IRelativePropsBridge bridge, IWin32Window owner = null)
        {
            _bridge = bridge;
            _owner = owner;
        }

        public Address EditAddress(Address model)
        {
            // Returns null when no bridge was supplied.
            return _bridge?.EditAddress(model);
        }

        public RelativePersonModel EditRelativePerson(string webFormsPath, RelativePersonModel model, Action<RelativePersonModel> successCallback = null)
        {
            var controller = new RelativePropsExternal(this, model);
            // The page is resolved under webFormsPath, e.g. "forms" gives
            // "forms\relativeProps.index.html" on Windows.
            using (var form = new FormRelativeProps(controller, Path.Combine(webFormsPath, PATH_TO_FORM)))
            {
                // With a null owner the dialog opens without a parent window.
                if (form.ShowDialog(_owner) == DialogResult.OK)
                {
                    // The callback runs only on OK, before returning; any other result returns the
                    // model that was passed in.
                    successCallback?.Invoke(controller.Model);
                    return controller.Model;
                }
            }

            return model;
        }

        public IEnumerable<SubdivisionInfo> GetSubdivisionByQuery(string query, string code = null)
        {
            return _bridge.GetSubdivisionByQuery(query, code);
        }

        public string GetSearchOptions()
        {
            return _bridge.GetSearchOptions();
        }
    }
}
