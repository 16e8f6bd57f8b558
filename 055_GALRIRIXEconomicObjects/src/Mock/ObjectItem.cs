/*
 * A base for economic items: Note and GroupName start as empty strings, and an optional owning
 * home is kept. Delete removes the item from that home's EconomicItems only when the home is a
 * Mock.Home. StartEdit does nothing.
 */
using System;
using GALRIRIX.Economic.Import;
using OBVEVO.Common.CS;
using OBVEVO.Common.CS.BLL;

namespace GALRIRIX.Economic.Objects.Mock
{
	public abstract class ObjectItem : IObject
	{
		private IHome m_Home;
		/// <summary>
		/// Concrete classes return their own type; the commit writer dispatches on it by exact
		/// comparison.
		/// </summary>
		public abstract Type Type {get;}
		
		private string m_Note = "";
		public ObjectItem()
		{
		}
		public ObjectItem(IHome home)
		{
			m_Home = home;
		}
		#region IEconomicItem Members


		public string Note
		{
			get
			{
				return m_Note;
			}
			set
			{
				m_Note = value;
			}
		}
		private string m_GroupName = "";
		public string GroupName
		{
			get
			{
				return m_GroupName;
			}
			set
			{
				m_GroupName = value;
			}
		}
		#endregion

		#region IEditable Members

		public virtual void StartEdit(ITransaction t)
		{
		}

		#endregion

		#region IObject Members

		/// <summary>
		/// Without an owning Mock.Home, for example after the parameterless constructor, nothing is
		/// removed.
		/// </summary>
		public virtual void Delete(ITransaction t)
		{
			Home home = m_Home as Home;
			if (home != null)
			{
				home.EconomicItems.Remove(this);
			}
		}

		#endregion
	}
}
