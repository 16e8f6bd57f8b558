/*
 * Shows a list of additional contracts, one UCAdditionalContractItem per entry, and turns an
 * item's index-based edit or delete request back into the matching AdditionalContractInfo for its
 * own subscribers. LoadContracts must run first: it subscribes to the items' static events and
 * creates both lists, which RefreshContracts then clears and refills. Both methods number items
 * from 1 in the order the BindingSource enumerates them. They show the header only when there is
 * at least one contract.
 */
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;
using System.Windows;
using System.Windows.Forms;
using Microsoft.VisualBasic.CompilerServices;
using OBVEVO.Domain.Procedures;

namespace OBVEVO.UIBase
{
    [ComVisible(true)]
    public partial class UCAdditionalContractList : System.Windows.Controls.UserControl
    {
        public delegate void ContractEditHandler(AdditionalContractInfo additionalContractSelected);
        private event ContractEditHandler EditAdditionalContract;

        public delegate void ContractDeleteHandler(AdditionalContractInfo additionalContractSelected);
        private event ContractDeleteHandler DelAdditionalContract;

        /// <summary>
        /// Item controls and the contracts they show, kept in the same order; the contract list is
        /// what the index lookups search.
        /// </summary>
        private List<UCAdditionalContractItem> _additionalContractItemsList;
        private List<AdditionalContractInfo> _additionalContractsList;

        public UCAdditionalContractList() : base()
        {
            this.InitializeComponent();
        }

        public void AddEditHandler(ContractEditHandler handler)
        {
            EditAdditionalContract += handler;
        }

        public void RemoveEditHandler(ContractEditHandler handler)
        {
            EditAdditionalContract -= handler;
        }

        public void AddDeleteHandler(ContractDeleteHandler handler)
        {
            DelAdditionalContract += handler;
        }

        public void RemoveDeleteHandler(ContractDeleteHandler handler)
        {
            DelAdditionalContract -= handler;
        }

        private List<UCAdditionalContractItem> GetAdditionalContractItemsList()
        {
            return _additionalContractItemsList;
        }

        private void SetAdditionalContractItemsList(List<UCAdditionalContractItem> additionalContractItemsList)
        {
            _additionalContractItemsList = additionalContractItemsList;
        }

        /// <summary>
        /// Each call adds another subscription to the static item events, which fire for items of
        /// any list instance. The cast of additionalContract.List requires it to hold
        /// AdditionalContractInfo objects; with zero items the cast is skipped.
        /// </summary>
        public void LoadContracts(BindingSource additionalContract)
        {
            this.SubscribeItemEvents();
            _additionalContractsList = new List<AdditionalContractInfo>();
            if (additionalContract.Count > 0)
                _additionalContractsList.AddRange((IEnumerable<AdditionalContractInfo>)additionalContract.List);

            this.SetAdditionalContractItemsList(new List<UCAdditionalContractItem>());

            // Populate writes index into NumberInList, so the first contract gets "1", the next
            // "2", and so on.
            var index = 1;
            foreach (AdditionalContractInfo contract in additionalContract)
            {
                UCAdditionalContractItem currentunit = new UCAdditionalContractItem();
                currentunit.Populate(contract, index);
                index = index + 1;
                this.GetAdditionalContractItemsList().Add(currentunit);
            }

            ContractListBox.ItemsSource = this.GetAdditionalContractItemsList();

            if (_additionalContractsList.Count > 0)
            {
                HeaderLabel.Visibility = Visibility.Visible;
            }
            else
            {
                HeaderLabel.Visibility = Visibility.Hidden;
            }
        }

        /// <summary>
        /// Finds the contract whose NumberInList, parsed as a number, equals index; for index 2 it
        /// matches NumberInList "2". First throws InvalidOperationException if nothing matches.
        /// </summary>
        private void EditAdditionalContractClick(int index)
        {
            var aditionalContractSelected =
                _additionalContractsList.First(covdd => Conversions.ToDouble(covdd.NumberInList) == index);

            ContractEditHandler EditAdditionalContractEvent = EditAdditionalContract;
            if (EditAdditionalContractEvent != null)
                EditAdditionalContractEvent(aditionalContractSelected);
        }

        private void DelAdditionalContractClick(int index)
        {
            var aditionalContractSelected =
                _additionalContractsList.First(covdd => Conversions.ToDouble(covdd.NumberInList) == index);

            ContractDeleteHandler DelAdditionalContractEvent = DelAdditionalContract;
            if (DelAdditionalContractEvent != null)
                DelAdditionalContractEvent(aditionalContractSelected);
        }

        /// <summary>
        /// Uses the lists created by LoadContracts, so it throws NullReferenceException if
        /// LoadContracts has not run. Unlike LoadContracts, it does not subscribe again.
        /// </summary>
        public void RefreshContracts(BindingSource additionalContract)
        {
            this.GetAdditionalContractItemsList().Clear();
            _additionalContractsList.Clear();
            if (additionalContract.Count > 0) _additionalContractsList.AddRange((IEnumerable<AdditionalContractInfo>)additionalContract.List);

            var index = 1;
            foreach (AdditionalContractInfo contract in additionalContract)
            {
                UCAdditionalContractItem currentunit = new UCAdditionalContractItem();
                currentunit.Populate(contract, index);
                index = index + 1;
                this.GetAdditionalContractItemsList().Add(currentunit);
                currentunit.UpdateLayout();
            }

            // A new list instance is assigned so that ItemsSource actually changes value; List<T>
            // sends no change notifications, so refilling the old instance alone would not redraw
            // the ListBox.
            List<UCAdditionalContractItem> additionalContractItems_list = new List<UCAdditionalContractItem>();
            additionalContractItems_list.AddRange(this.GetAdditionalContractItemsList());
            ContractListBox.ItemsSource = additionalContractItems_list;

            // Hidden, not Collapsed, keeps the header's space in the layout when the list is
            // empty.
            if (_additionalContractsList.Count > 0)
            {
                HeaderLabel.Visibility = Visibility.Visible;
            }
            else
            {
                HeaderLabel.Visibility = Visibility.Hidden;
            }
        }

        public void SubscribeItemEvents()
        {
            UCAdditionalContractItem.AddEditRequestHandler(EditAdditionalContractClick);
            UCAdditionalContractItem.AddDeleteRequestHandler(DelAdditionalContractClick);
        }

        /// <summary>
        /// Removes one subscription per call; after several LoadContracts calls, as many calls are
        /// needed to detach fully.
        /// </summary>
        public void UnsubscribeItemEvents()
        {
            UCAdditionalContractItem.RemoveEditRequestHandler(EditAdditionalContractClick);
            UCAdditionalContractItem.RemoveDeleteRequestHandler(DelAdditionalContractClick);
        }
    }
}
