/*
 * Concrete write-off record that only changes Type. The Smart transaction writer matches this Type
 * to create the object through AddOutcome.
 */
using System;
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Objects.Mock;
using OBVEVO.Common.CS.BLL;

namespace GALRIRIX.Economic.Objects.AccountTransactions
{
	/// <summary>
	/// Представляет объект: "Списание"
	/// </summary>
	public class Outcome :GALRIRIX.Economic.Objects.AccountTransactions.AccountTransaction
	{
		#region IEconomicItem Members
		public override Type Type
		{
			get { return typeof(Outcome);}
		}

	
		#endregion
	}
}
