/*
 * Links importers to the target home and collects duplicate conflicts for a later merge. Importers
 * call SafeRegisterConflict when a commit raises DuplicatedEconomicItemException. A conflict is
 * recorded only when the old and new items are the same kind, both legal persons or both not. Each
 * recorded conflict carries field specifiers: the standard subject set plus one per custom field
 * of the new item.
 */
using System;
using System.Collections;
using GALRIRIX.Economic.Import;
using OBVEVO.Common.CS.BLL;
using GALRIRIX.Merger;

namespace GALRIRIX.Economic.Subjects
{
	public class SubjectsImporterResolve: GALRIRIX.Economic.Import.IImporterResolve
	{
		private GALRIRIX.Economic.Import.IHomeBase m_Home;
		public GALRIRIX.Economic.Import.IHomeBase Home
		{
			get { return m_Home; }
			set { m_Home = value; }
		}
		
		/// <summary>
		/// The constructor fills this list. Setting it to null turns registration off, because
		/// SafeRegisterConflict checks for null first.
		/// </summary>
		public ArrayList m_Conflicts = null;

		public SubjectsImporterResolve(GALRIRIX.Economic.Import.IHomeBase home)
		{
			m_Home = home;
			m_Conflicts = new ArrayList();
		}

		public void SafeRegisterConflict(DuplicatedEconomicItemException de)
		{
			if( m_Conflicts != null)
			{
				Type tpLegalPerson = typeof(ILegalPerson);
				bool isNewItemLegal = tpLegalPerson.IsAssignableFrom(de.m_NewItem.Type);
				bool isOldItemLegal = tpLegalPerson.IsAssignableFrom(de.m_OldItem.Type);
				//Если оба элемента - юридические лица, или оба физ лица
				if((isNewItemLegal&&isOldItemLegal)||((!isNewItemLegal)&&(!isOldItemLegal)))
				{
					IFieldSpecifier[] fs = Merger.SubjectMergeSpecifiers.GetMergeSpecifiers((ISubject)de.m_OldItem);
					ICustomFields cfNewItem = de.m_NewItem as ICustomFields;
					if (cfNewItem != null)
					{
						IFieldSpecifier[] fsCustomFields = new IFieldSpecifier[cfNewItem.CustomFields.Count];
						for (int i = 0; i < cfNewItem.CustomFields.Count; ++i)
						{
							fsCustomFields[i] = new GALRIRIX.Economic.Subjects.Merger.CustomFieldSpecifier((cfNewItem.CustomFields[i] as ICustomField).Name);
						}
						// With 5 standard specifiers and 2 custom fields, the array grows to 7 and
						// the custom ones go to indices 5 and 6.
						Array.Resize(ref fs, fsCustomFields.Length + fs.Length);
						int j = 0;
						for (int i = fs.Length - fsCustomFields.Length; i < fs.Length; ++i, ++j)
						{
							fs[i] = fsCustomFields[j];
						}
					}

					m_Conflicts.Add(new GALRIRIX.Economic.Subjects.Merger.Conflict(
						(ISubject)de.m_OldItem,
						(ISubject)de.m_NewItem,
						fs));
				}
			}
		}

		/// <summary>
		/// Records nothing here. The pair goes straight to the resolver to merge within transaction
		/// t, under the same same-kind rule.
		/// </summary>
		public void SafeUpdateMergeBasedOnNewConflict(ITransaction t, DuplicatedEconomicItemException de, IResolver resolver)
		{
			Type tpLegalPerson = typeof(ILegalPerson);
			bool isNewItemLegal = tpLegalPerson.IsAssignableFrom(de.m_NewItem.Type);
			bool isOldItemLegal = tpLegalPerson.IsAssignableFrom(de.m_OldItem.Type);
			//Если оба элемента - юридические лица, или оба физ лица
			if ((isNewItemLegal && isOldItemLegal) || ((!isNewItemLegal) && (!isOldItemLegal)))
				resolver.ResolveMerge(t, de.m_OldItem, de.m_NewItem);
		}
	}
	
}
