using System;
using System.Collections;

namespace GALRIRIX.PrintEnvelope
{	
	/// <summary>
	/// Enum values follow declaration order, so Notify is 0 and Letter is 1, matching their codes
	/// "0" and "1".
	/// </summary>
	public enum ETypeBlank
	{
		[GALRIRIX.Common.DataMap.CodeAndDescription("0","Уведомление")]
		Notify,
		[GALRIRIX.Common.DataMap.CodeAndDescription("1","Конверт")]
		Letter		
	}

	public interface ICustomBlank
	{
		string Name{get;set;}
		int Width{get;set;}
		int Height{get;set;}
		IList Pages{get;}
		ETypeBlank TypeBlank{get;set;}

		event EventHandler OnChange;
		PrintEnvelope.CustomBlank.IPageSpecification AddPage(PrintEnvelope.CustomBlank.IPageSpecification page);
		void RemovePage(PrintEnvelope.CustomBlank.IPageSpecification page);			
	}	
}
