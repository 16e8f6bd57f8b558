/*
 * Stages imported subjects in a private in-memory Mock.Home and writes them into the real home
 * when the transaction writer runs. Smart.Home's AddNaturalPerson and AddLegalPerson create
 * objects only in the buffer. StartTransaction returns a TransactionWriter whose AddItem copies
 * each buffered item into the original home, and whose Rollback empties the buffer.
 * LengthFieldsChecker adapts the subject field-length checker to IChecker and turns the names of
 * truncated fields into one warning message.
 */
using System;
using System.Collections;
#pragma warning disable CS0169

using OBVEVO.Common.CS.BLL;
using OBVEVO.Common.CS.Lists;
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Subjects.Smart
{
	#region
	public class LengthFieldsChecker: IChecker
	{
		public LengthFieldsChecker(Subjects.LengthFieldsChecker checker)
		{
			m_Checker = checker;
		}

		/// <summary>
		/// Adds nothing unless the wrapped checker returns field names. A single name gives the
		/// singular message. Several names are quoted and joined with ", ", e.g. a and b become
		/// "a", "b", in the plural message. The warnings list is created only if needed. The item
		/// is cast to ISubject, so other item types throw.
		/// </summary>
		public void Check(IEconomicItem em, ref ArrayList warnings)
		{
			ArrayList short_warnings = null;

			m_Checker.Check((ISubject)em, ref short_warnings);

			if (short_warnings != null)
			{
				if (warnings == null)
					warnings = new ArrayList();
				System.Text.StringBuilder long_warning = new System.Text.StringBuilder();
				if (short_warnings.Count == 1)
				{
					warnings.Add(
							String.Format("поле \"{0}\" обрезано, так как превышает максимально допустимую длину",
								short_warnings[0]));
				}
				else
				{
					long_warning.Append("поля ");
					bool first = true;
					foreach (string name in short_warnings)
					{
						if (!first)
						{
							long_warning.Append(", ");
						}
						first = false;
						long_warning.Append("\"");
						long_warning.Append(name);
						long_warning.Append("\"");
					}
					long_warning.Append(" обрезаны, так как превышают максимально допустимую длину");
					warnings.Add(long_warning.ToString());
				}
			}
		}
		
		public Subjects.LengthFieldsChecker m_Checker;
	}
	
	public class Home: HomeWriter, IESHome
	{
		public IESHome OriginalHome
		{
			get	{				
				return original_home as IESHome;				
			} 
		}
		
		public Subjects.Mock.Home BufferHome
		{
			get	{				
				return buffer_home as Subjects.Mock.Home;				
			} 
		}
		
		/// <summary>
		/// Each Smart.Home gets its own new buffer home.
		/// </summary>
		public Home( IESHome original_home)
			: base(original_home, new Subjects.Mock.Home()) 
		{			
		}

		public Home(IESHome original_home, IChecker checker)
			: base(original_home, new Subjects.Mock.Home(), checker)
		{
		}

		public override ITransaction StartTransaction()
		{
			return new Writers.TransactionWriter(this);
		}

		public INaturalPerson AddNaturalPerson( ITransaction t)
		{
			return BufferHome.AddNaturalPerson(t);
		}

		public ILegalPerson AddLegalPerson( ITransaction t)
		{
			return BufferHome.AddLegalPerson(t);
		}

		/// <summary>
		/// The flag lives in the original home, not the buffer.
		/// </summary>
		public bool UseInitialForDuplicates {
			get
			{
				return OriginalHome.UseInitialForDuplicates;
			}
			set
			{
				OriginalHome.UseInitialForDuplicates = value;
			}
		}
	}
	#endregion
}
namespace GALRIRIX.Economic.Subjects.Smart.Writers
{
	#region

	internal class TransactionWriter : GALRIRIX.Economic.Import.TransactionWriter
	{
		protected Subjects.Smart.Home Home
		{
			get	{				
				return home as Subjects.Smart.Home;				
			} 
		}

		public TransactionWriter(Subjects.Smart.Home home)
			: base(home)
		{
		}

		/// <summary>
		/// Items whose Type is assignable to ILegalPerson take the legal path. Every other item is
		/// cast to INaturalPerson, so a type that is neither throws. ChangeFields runs after the
		/// copy, so it sees the copied values. Then custom fields are prepared, and the new object
		/// goes into AddedItems.
		/// </summary>
		protected override void AddItem(IEconomicItem em, ref ITransaction t)
		{
			if (typeof(Subjects.ILegalPerson).IsAssignableFrom(em.Type))
			{
				Subjects.ILegalPerson lp = Home.OriginalHome.AddLegalPerson(t);
				Subjects.LegalPersonUtil.CopyFromTo((Subjects.ILegalPerson)em, lp);
				Home.OriginalHome.ChangeFields(lp);
				PrepareCustomFields(lp, Home.OriginalHome);
				home.AddedItems.Add(lp);
				
			}
			else
			{
				Subjects.INaturalPerson np = Home.OriginalHome.AddNaturalPerson(t);
				Subjects.NaturalPersonUtil.CopyFromTo((Subjects.INaturalPerson)em, np);
				Home.OriginalHome.ChangeFields(np);
				PrepareCustomFields(np, Home.OriginalHome);
				home.AddedItems.Add(np);
			}
		}
		
		/// <summary>
		/// Only the buffer is cleared. This override does not call into the original home.
		/// </summary>
		public override void Rollback()
		{
			Home.BufferHome.Clear();
		}
	}
	#endregion
}
