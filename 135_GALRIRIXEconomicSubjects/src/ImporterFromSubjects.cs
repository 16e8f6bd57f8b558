/*
 * Copies subjects from a list or from another home into the target home. For each source item, the
 * base class calls AddedItem. AddedItem starts a transaction, creates a new legal or natural
 * person in it, and copies the fields across. It returns the new item with its display name and
 * passes the transaction back through the out parameter.
 */
using System;
using System.Collections;
using GALRIRIX.Economic.Import;
using OBVEVO.Common.CS.BLL;

namespace GALRIRIX.Economic.Subjects
{
	public class ImporterFromSubjects : GALRIRIX.Economic.Import.ImporterFromEconomicItem
	{
		public ImporterFromSubjects(IESHome home, IList list)
			: this(home, (IEnumerable)list, list.Count)
		{ }
		public ImporterFromSubjects(IESHome home, IESHome home_src)
			: this(home, (IEnumerable)home_src.EconomicItems, ((IHomeBase)home_src).EconomicItems.Count)
		{ }
		public ImporterFromSubjects(IESHome home, IEnumerable source, int count)
			: base(new SubjectsImporterResolve(home), source, count)
		{
		}
		
		protected override IEconomicItem AddedItem(IEconomicItem item, out ITransaction transaction, out string name)
		{
			IEconomicItem result;
			// Any item whose type is not assignable to ILegalPerson is cast to INaturalPerson. An
			// item of any other kind throws InvalidCastException at that cast.
			if (typeof(ILegalPerson).IsAssignableFrom(item.Type))
			{
				ILegalPerson orig = (ILegalPerson)item;
				transaction = ImporterResolve.Home.StartTransaction();
				ILegalPerson newItem = ((IESHome)ImporterResolve.Home).AddLegalPerson(transaction);
				LegalPersonUtil.CopyFromTo(orig, newItem);
				ImporterResolve.Home.ChangeFields(newItem);
				result = newItem;
			}
			else
			{
				INaturalPerson orig = (INaturalPerson)item;
				transaction = ImporterResolve.Home.StartTransaction();
				INaturalPerson newItem = ((IESHome)ImporterResolve.Home).AddNaturalPerson(transaction);
				NaturalPersonUtil.CopyFromTo(orig, newItem);
				ImporterResolve.Home.ChangeFields(newItem);
				result = newItem;
			}
			// The name comes from the new copy, not from the source item.
			name = SubjectUtil.NameForList((ISubject)result);
			return result;
		}
	}
}
