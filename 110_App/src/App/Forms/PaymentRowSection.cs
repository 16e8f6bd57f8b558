/*
 * Fills one payment line with its index, amount, document date and balance, and adds the payment
 * name to the documents field when there is one. Compact mode leaves out the date and the
 * separator before the name.
 */
using System.Runtime.InteropServices;
using App.Adapters;
using App.Appointments;
using App.Elements;
using App.Resources;
using CreditorRegistry;
using Microsoft.VisualBasic.CompilerServices;

namespace App.Forms;

[ComVisible(true)]
public class PaymentRowSection : ContainerElement
{
	protected CreditorRegistryDataSet.CreditorRow2 _payment;

	protected int _index;

	protected bool _compact;

	[Element("index", "")]
	protected XmlFieldElement IndexCell;

	[Element("payment", "")]
	protected XmlFieldElement PaymentCell;

	[Element("payment_docs", "")]
	protected XmlFieldElement PaymentDocsCell;

	[Element("payments_sum", "")]
	protected XmlFieldElement PaymentsSumCell;

	protected override void ApplyValue(object aa)
	{
		// The zero-based position among active payments that ClaimDetailSection assigns.
		IndexCell.SetValue(_index);
		PaymentCell.SetValue(_payment.Amount);
		if (!_compact)
		{
			PaymentDocsCell.SetValue(_payment.ModifiedDate.ToShortDateString());
		}
		PaymentsSumCell.SetValue(_payment.Balance);
		// In full mode the name follows the date after a separator; in compact mode no date or
		// separator is written before it.
		if (!string.IsNullOrEmpty(_payment.Name))
		{
			if (!_compact)
			{
				PaymentDocsCell.SetValue(Operators.AddObject(PaymentDocsCell.GetValue(), StringTable.LocalText487()));
			}
			PaymentDocsCell.SetValue(Operators.AddObject(PaymentDocsCell.GetValue(), _payment.Name));
		}
	}

	public PaymentRowSection(CreditorRegistryDataSet.CreditorRow2 aa, int ab, bool ac = false)
		: base(StringTable.PaymentRowTag(), ToggleState.Off)
	{
		_compact = false;
		_payment = aa;
		_index = ab;
		_compact = ac;
	}
}
