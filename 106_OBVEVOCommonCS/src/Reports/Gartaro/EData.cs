/*
 * Leaf report element that holds a cell's text and copies it into its data attribute when
 * evaluated.
 */
using System;
using OBVEVO.Reports.CS.ReportLib;
using Attribute = OBVEVO.Reports.CS.ReportLib.Attribute;

namespace OBVEVO.Common.CS.Reports.Gartaro
{
		/// <summary>
		/// Данные ячейки
		/// </summary>
		internal class EData: Element
		{
			protected string dataValue;
			[ElementAttribute("data", "")]
			internal Attribute data;

			public EData(string data)
				:base("data", ElementKind.INVISIBLE, "")
			{
				// The text is kept as given and only written to the attribute in _Eval.
				this.dataValue = data;
			}

			protected override void _Eval(object context)
			{
				data.Value = dataValue;
			}
		}
}
