/*
 * Fill takes an untyped ArrayList together with an int argument.
 */
using System.Collections;

namespace App.Storage
{
	public interface IReportWriter
	{
		void Fill(ArrayList p0, int p1);
	}
}
