/*
 * Wraps an ETypeBlank code string and looks up its numeric value and its description through
 * CodeAndDescriptionAttribute on every access.
 */
using OBVEVO.Common.CS.DataMap;

namespace GALRIRIX.PrintEnvelope
{
	public class TypeBlank
	{
		public TypeBlank()
		{
		}
		public TypeBlank(string Code)
		{
			this.Code=Code;
		}
		public string Code{get ;set;}
		public int Value{
			get
			{
				return CodeAndDescriptionAttribute.GetValueByCode(typeof(ETypeBlank),this.Code);
			}
		}
		public override string ToString()
		{
			return CodeAndDescriptionAttribute.GetDescriptionByCode(Code, typeof(ETypeBlank));
		}
	}
}
