/*
 * Report cell element that writes its stored type name into the type attribute and appends one
 * EData child holding the stored text. ERow creates one ECell per visible column.
 */
using System;
using OBVEVO.Reports.CS.ReportLib;
using Attribute = OBVEVO.Reports.CS.ReportLib.Attribute;

namespace OBVEVO.Common.CS.Reports.Gartaro
{
		/// <summary>
		/// Ячейка строки с типом и данными
		/// </summary>
		public class ECell: Element
		{
			protected string typeName;
			protected string dataValue;
			[ElementAttribute("type", "General")]
			internal Attribute type;

			public ECell(string type, string data)
				:base("type", ElementKind.INVISIBLE, "")
			{
				this.typeName = type;
				this.dataValue = data;
			}

			protected override void _Eval(object context)
			{
				type.Value = typeName;
				AppendChild(new EData(dataValue));
			}
		}
}
