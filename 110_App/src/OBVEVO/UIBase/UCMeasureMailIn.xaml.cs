/*
 * Keeps a mail-in identifier and its descriptive text for a WPF control, both filled together by
 * LoadFromReply, and raises a static event when a hyperlink in the control is clicked, passing the
 * Guid held in the hyperlink's Tag. Because the event field is static, every instance of the
 * control shares one subscriber list. Adding and removing handlers uses lock-free compare-exchange
 * loops, so concurrent subscriptions from several threads are not lost.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using Microsoft.VisualBasic.CompilerServices;
using OBVEVO.Domain.Procedures;

namespace OBVEVO.UIBase
{
    [DesignerGenerated]
    [System.Runtime.InteropServices.ComVisible(true)]
    public partial class UCMeasureMailIn : UserControl
    {
        public delegate void MailInIdHandler(Guid gMailIn);

        /// <summary>
        /// Shared by all instances; null while nobody is subscribed.
        /// </summary>
        private static MailInIdHandler onGotoMailIn;
        private string infoAboutMailIn;
        private Guid? mailIn;

        public UCMeasureMailIn()
        {
            InitializeComponent();
        }

        public static event MailInIdHandler GotoMailInEvent
        {
            add
            {
                // Combines onto a snapshot and publishes it only if the field still holds that
                // snapshot; if another thread changed it meanwhile, the loop retries with the
                // newer value.
                var gotoMailIn = onGotoMailIn;
                MailInIdHandler gotoMailIn2;
                do
                {
                    gotoMailIn2 = gotoMailIn;
                    var value2 = (MailInIdHandler)Delegate.Combine(gotoMailIn2, value);
                    gotoMailIn = System.Threading.Interlocked.CompareExchange(ref onGotoMailIn, value2, gotoMailIn2);
                } while ((object)gotoMailIn != gotoMailIn2);
            }
            remove
            {
                var gotoMailIn = onGotoMailIn;
                MailInIdHandler gotoMailIn2;
                do
                {
                    gotoMailIn2 = gotoMailIn;
                    // Same retry scheme as add; Delegate.Remove yields null once the last handler
                    // is removed, which returns the event to its unsubscribed state.
                    var value2 = (MailInIdHandler)Delegate.Remove(gotoMailIn2, value);
                    gotoMailIn = System.Threading.Interlocked.CompareExchange(ref onGotoMailIn, value2, gotoMailIn2);
                } while ((object)gotoMailIn != gotoMailIn2);
            }
        }

        public string GetMailInData()
        {
            return infoAboutMailIn;
        }

        public void SetMailInData(string value)
        {
            infoAboutMailIn = value;
        }

        public Guid? GetMailInId()
        {
            return mailIn;
        }

        public void SetMailInId(Guid? value)
        {
            mailIn = value;
        }

        /// <summary>
        /// Overwrites both stored values from the reply; the id may be null.
        /// </summary>
        public void LoadFromReply(MeasureMailReply result)
        {
            SetMailInId(result.IDВходящего);
            SetMailInData(result.ДанныеОВходящем);
        }

        private void LinkMailInForm_Click(object sender, RoutedEventArgs e)
        {
            if (onGotoMailIn != null)
            {
                var invoker = onGotoMailIn;
                // The handler expects the sender to be a Hyperlink whose Tag is either null or a
                // boxed Guid; any other Tag type makes the unboxing cast throw.
                var tag = ((System.Windows.Documents.Hyperlink)sender).Tag;
                Guid invocationList;
                if (tag == null)
                {
                    // A missing Tag is passed on as default(Guid) rather than skipping the event.
                    invocationList = default;
                }
                else
                {
                    invocationList = (Guid)tag;
                }

                invoker.Invoke(invocationList);
            }
        }
    }
}
