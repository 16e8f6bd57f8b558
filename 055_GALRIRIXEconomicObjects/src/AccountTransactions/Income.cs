/*
 * Income transaction that adds no data; its Type lets the commit writer route it to AddIncome on
 * the original home.
 */
using System;
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Objects.Mock;
using OBVEVO.Common.CS;
using OBVEVO.Common.CS.BLL;

namespace GALRIRIX.Economic.Objects.AccountTransactions
{
	public class Income : AccountTransaction
	{
		public override Type Type
		{
			get
			{
				return typeof(Income);
			}
		}

		public Income()
		{
		}
	}
}
