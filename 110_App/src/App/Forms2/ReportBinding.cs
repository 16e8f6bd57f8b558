/*
 * Binds a report's Identity, its restructuring Settings, a Cycle and a Range together with its own
 * Title and Subtitle, all as plain read-write properties over private fields. Settings starts as
 * null, so the text defaults that RestructuringSettings gives its fields exist here only once an
 * instance of it is created and assigned.
 */
using System;
using System.Xml.Serialization;
using System.Xml.Schema;
namespace App.Forms2
{
    public class ReportBinding
    {

        private global::Reports2.OrderLinks identity;
        public global::Reports2.OrderLinks Identity
        {
            get
            {
                return this.identity;
            }
            set
            {
                this.identity = value;
            }
        }

        private RestructuringSettings settings;
        public RestructuringSettings Settings
        {
            get
            {
                return this.settings;
            }
            set
            {
                this.settings = value;
            }
        }

        private global::BankCards.CardBatch cycle;
        public global::BankCards.CardBatch Cycle
        {
            get
            {
                return this.cycle;
            }
            set
            {
                this.cycle = value;
            }
        }

        private ReceiptGroup range;
        public ReceiptGroup Range
        {
            get
            {
                return this.range;
            }
            set
            {
                this.range = value;
            }
        }

        /// <summary>
        /// This Title and Subtitle are fields separate from Settings.Title and Settings.Subtitle;
        /// setting one pair leaves the other unchanged, so the two pairs can differ.
        /// </summary>
        private string title;
        public string Title
        {
            get
            {
                return this.title;
            }
            set
            {
                this.title = value;
            }
        }

        private string subtitle;
        public string Subtitle
        {
            get
            {
                return this.subtitle;
            }
            set
            {
                this.subtitle = value;
            }
        }
    }
}
