/*
 * Submit passes a string together with a NodeBinding.
 */
using Reporting;

namespace App.Storage
{
	public interface IFormRenderer
	{
		void Submit(string p0, NodeBinding p1);
	}
}
