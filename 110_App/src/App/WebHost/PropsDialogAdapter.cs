using System;
using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;
using DataAccess2;
using OBVEVO.Domain.Address;
using OBVEVO.Domain.PassportDocument;

namespace App.WebHost
{
    /// <summary>
    /// Открывает диалог web-клиента для редактирования сведений и передаёт работу с адресами провайдеру
    /// </summary>
    internal class PropsDialogAdapter : IAddressResolver
    {
        private const string relativeProps = "relativeProps.index.html";

        /// <summary>
        /// Used without a null check by FindSubdivisions and GetCountry, but through ?. by
        /// Normalize, so a null provider only fails on the lookups.
        /// </summary>
        private IAddressProvider2 m_bear;
        private readonly IWin32Window parentWindow;

        public PropsDialogAdapter(IAddressProvider2 bear, IWin32Window parentWindow = null)
        {
            m_bear = bear;
            this.parentWindow = parentWindow;
        }

        public Address Normalize(Address address) => m_bear?.Normalize(address);

        public FamilyMember Resolve(string vendorPath, FamilyMember props, Action<FamilyMember> actionModify = null)
        {
            var form = new AddressBridge(this, props);
            using (var dlg = new WebHostForm(form, Path.Combine(vendorPath, relativeProps)))
            {
                // Only an OK result returns the edited model; cancelling or closing the dialog
                // returns the props passed in unchanged.
                if (dlg.ShowDialog(parentWindow) == DialogResult.OK)
                {
                    // The callback sees the edited model before it is returned, and Model is
                    // read once for the callback and again for the return value.
                    actionModify?.Invoke(form.Model);
                    return form.Model;
                }
            }

            return props;
        }

        public IEnumerable<SubdivisionInfo> FindSubdivisions(string code_OKRF, string term = null)
        {
            return m_bear.FindSubdivisions(code_OKRF, term);
        }

        public string GetCountry()
        {
            return m_bear.GetCountry();
        }
    }

}
