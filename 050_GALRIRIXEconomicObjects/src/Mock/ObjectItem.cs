using System;

 
using GALRIRIX.Economic.Import;
using OBVEVO.Common.CS.BLL;


namespace GALRIRIX.Economic.Objects.Mock
{
	/// <summary>
	///  Представляет заглушку, для домашнего объекта
	/// </summary>	
	public abstract class ObjectItem:IObject 
	{
		/// <summary>
		/// Уникальный тип объекта, кам правило, это: typeof(INameOne);
		/// </summary>
		public abstract Type Type {get;}
	
		/// <summary>
		/// Note and group name start out empty rather than null, so a copied note is non-null
		/// unless someone set null.
		/// </summary>
		string note="";
		string groupName="";
		/// <summary>
		/// Stays null when the parameterless constructor is used. The Add* methods of the mock home
		/// use that constructor, so Delete on those items does nothing.
		/// </summary>
		IHome home= null;
		#region ObjectItem ctor
		public ObjectItem()
		{}
		public ObjectItem(IHome home)
		{
			this.home= home;
		}

		#endregion
		#region INoteable Members
		/// <summary>
		/// Примечание к объекту
		/// </summary>
		public string Note
		{
			get {return note; }
			set {note= value;}
			
		}

		#endregion
		#region IGroupName Members

		/// <summary>
		/// Группа элемента
		/// </summary>
		public string GroupName
		{
			get {return groupName; }
			set{ groupName= value;}
		}

		#endregion
		#region IEditable Members

		/// <summary>
		/// Начать редактирование
		/// </summary>
		public virtual void StartEdit(ITransaction t)
		{

		}
	
		#endregion

		#region IDeleteable Members

		/// <summary>
		/// Удаление 
		/// </summary>
		public virtual void Delete(ITransaction t)
		{
			// Delete removes the item only when the owner is the mock Home. Any other IHome is
			// left untouched.
			Home h= home as Home;
			if(h!=null) h.EconomicItems.Remove(this);
		}
	
		#endregion
	}
}
