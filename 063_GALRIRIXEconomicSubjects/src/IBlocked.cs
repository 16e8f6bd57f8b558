/*
 * Exposes a readable and writable Blocker string for an object that can be blocked.
 */
using System;

namespace GALRIRIX.Economic.Subjects
{
	public interface IBlocked 
	{ 
		String Blocker  {get;set;}
	}
}
