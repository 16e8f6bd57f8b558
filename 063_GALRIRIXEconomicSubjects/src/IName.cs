/*
 * A single readable and writable Name string.
 */
using System;

namespace GALRIRIX.Economic.Subjects
{
	public interface IName
	{	
		String Name { get;set; }
	}
}
