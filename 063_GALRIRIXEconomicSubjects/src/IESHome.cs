/*
 * Home for economic subjects that creates natural or legal persons inside a transaction, carries
 * custom field support, and holds a settable UseInitialForDuplicates flag.
 */
using System;

using OBVEVO.Common.CS.BLL;
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Subjects
{
	public interface IESHome : IHome, IHomeBase, ICustomFields, ICustomFieldsManipulation
	{
		INaturalPerson AddNaturalPerson(ITransaction t);
		ILegalPerson AddLegalPerson(ITransaction t);
		Boolean UseInitialForDuplicates {get; set;}
	}	
}
