/*
 * A positioned person who also records the organization as a string.
 */
using System;

namespace GALRIRIX.Economic.Subjects
{
	public interface IEmployee : IPositioned
	{ 
		String Organization {get;set;}
	}
}
