/*
 * A chief's first, middle and last name, plus Position and DocumentBase strings.
 */
using System;

namespace GALRIRIX.Economic.Subjects
{
	public interface IChiefInfo : INaturalPersonName
	{ 
		String Position {get;set;}
		String DocumentBase {get;set;}
	}
}
