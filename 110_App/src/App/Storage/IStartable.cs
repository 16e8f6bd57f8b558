/*
 * COM-visible contract with a single Start method that COM clients can call.
 */
using System.Runtime.InteropServices;

namespace App.Storage
{
	[ComVisible(true)]
	public interface IStartable
	{
		void Start();
	}
}
