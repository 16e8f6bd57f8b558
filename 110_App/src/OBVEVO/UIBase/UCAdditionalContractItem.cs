/*
 * Displays one additional contract as a list entry and forwards edit and delete requests to
 * whatever has subscribed. Populate stores the contract, writes its 1-based position into the
 * contract's NumberInList and builds the display text. The edit button, the delete button and a
 * double-click on the grid raise static events that carry an index read from the sender's Tag.
 * Because the events are static, a handler added through the Add methods hears requests from every
 * instance of this control, not just one item.
 */
using System;
using System.Runtime.InteropServices;
using System.Windows;
using System.Windows.Input;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using OBVEVO.Domain.Procedures;

namespace OBVEVO.UIBase
{
    [ComVisible(true)]
    public partial class UCAdditionalContractItem : System.Windows.Controls.UserControl
    {
        /// <summary>
        /// The event is static, so all instances share it; the int passed is the index taken from
        /// the clicked element's Tag.
        /// </summary>
        public delegate void EditRequestHandler(int index);
        private static event EditRequestHandler BtnEditAdditionalContractClick;
        
        public delegate void DeleteRequestHandler(int index);
        private static event DeleteRequestHandler BtnDeleteAdditionalContractClick;

        private AdditionalContractInfo _additionalContract;
        private string _additionalContractText;
        private int _index;
        
        public UCAdditionalContractItem() : base()
        {
            this.InitializeComponent();
        }

        /// <summary>
        /// Adding the same handler twice makes it run twice per request; each Remove call takes one
        /// copy away.
        /// </summary>
        public static void AddEditRequestHandler(EditRequestHandler handler)
        {
            BtnEditAdditionalContractClick += handler;
        }

        public static void RemoveEditRequestHandler(EditRequestHandler handler)
        {
            BtnEditAdditionalContractClick -= handler;
        }

        public static void AddDeleteRequestHandler(DeleteRequestHandler handler)
        {
            BtnDeleteAdditionalContractClick += handler;
        }

        public static void RemoveDeleteRequestHandler(DeleteRequestHandler handler)
        {
            BtnDeleteAdditionalContractClick -= handler;
        }

        public AdditionalContractInfo ContractInfo
        {
            get { return _additionalContract; }
            set { this._additionalContract = value; }
        }

        public string ContractText
        {
            get { return this._additionalContractText; }
            set { this._additionalContractText = value; }
        }

        public int ItemNumber
        {
            get { return this._index; }
            set { this._index = value; }
        }
        
        /// <summary>
        /// Writes index into the contract itself as text, so later lookups by NumberInList find
        /// this contract. Example: index 3, NumberContract "12" and an empty date give "3." + tab +
        /// " №12"; an empty number or date part is left out.
        /// </summary>
        public void Populate(AdditionalContractInfo additionalContract, int index)
        {
            ContractInfo = additionalContract;
            
            this.ContractInfo.NumberInList = Conversions.ToString(index);
            ContractText = string.Empty;
            ItemNumber = index;
            ContractText = ContractText + index + "." + Constants.vbTab;
            if (!string.IsNullOrEmpty(this.ContractInfo.NumberContract))
                ContractText = ContractText + " №" + this.ContractInfo.NumberContract;
            if (!string.IsNullOrEmpty(this.ContractInfo.DateContract))
                ContractText = ContractText +
                               " дата заключения " + this.ContractInfo.DateContract;
        }

        /// <summary>
        /// Copying the event to a local before the null check keeps a concurrent unsubscribe from
        /// nulling it between the check and the call. The sender must be a Button, or the cast
        /// throws.
        /// </summary>
        private void EditUnits(object sender, RoutedEventArgs e)
        {
            EditRequestHandler btnEditAdditionalContractClickEvent = UCAdditionalContractItem.BtnEditAdditionalContractClick;
            if (btnEditAdditionalContractClickEvent != null)
                btnEditAdditionalContractClickEvent(Conversions.ToInteger(((System.Windows.Controls.Button)sender).Tag));
        }

        private void DelUnits(object sender, RoutedEventArgs e)
        {
            DeleteRequestHandler deleteAdditionalContractClick = UCAdditionalContractItem.BtnDeleteAdditionalContractClick;
            if (deleteAdditionalContractClick != null)
                deleteAdditionalContractClick(Conversions.ToInteger(((System.Windows.Controls.Button)sender).Tag));
        }

        /// <summary>
        /// Attaches a one-shot ContentRendered handler to the presentation source holding the
        /// sender; that handler only detaches itself the first time it runs.
        /// </summary>
        private void ChangeSourceUpdated(object sender, RoutedEventArgs e)
        {
            PresentationSource.FromVisual((System.Windows.Media.Visual) sender).ContentRendered += PresentationSource_ContentRendered;
        }

        private void PresentationSource_ContentRendered(object sender, EventArgs e)
        {
            ((PresentationSource) sender).ContentRendered -= PresentationSource_ContentRendered;
        }
        
        /// <summary>
        /// Only a left-button double-click (ClickCount 2) counts; it raises the same edit request
        /// as the edit button, with the index taken from the grid's Tag.
        /// </summary>
        private void AdditionalContractGrid_MouseDown(object sender, MouseButtonEventArgs e)
        {
            if (e.LeftButton == MouseButtonState.Pressed && e.ClickCount == 2)
            {
                EditRequestHandler btnEditAdditionalContractClickEvent = UCAdditionalContractItem.BtnEditAdditionalContractClick;
                if (btnEditAdditionalContractClickEvent != null)
                    btnEditAdditionalContractClickEvent(Conversions.ToInteger(((System.Windows.Controls.Grid)sender).Tag));
            }
        }
    }
}
