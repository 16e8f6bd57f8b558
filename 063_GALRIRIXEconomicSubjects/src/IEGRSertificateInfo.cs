/*
 * Certificate date, registrator, number and series, all readable and writable.
 */
using System;

namespace GALRIRIX.Economic.Subjects
{
	public interface IEGRSertificateInfo
	{
		DateTime Date {get;set;}
		String Registrator {get;set;}
		String Number {get;set;}
		String Series {get;set;}
	}
}
