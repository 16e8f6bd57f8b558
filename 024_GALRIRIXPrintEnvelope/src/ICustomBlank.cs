/*
 * Declares the blank kind, notification or envelope, each tagged with a code and description.
 */
using System;
using System.Collections;

namespace GALRIRIX.PrintEnvelope
{	
	public enum ETypeBlank
	{
		[OBVEVO.Common.CS.DataMap.CodeAndDescription("0","Уведомление")]
		Notify,
		[OBVEVO.Common.CS.DataMap.CodeAndDescription("1","Конверт")]
		Letter		
	}

}
