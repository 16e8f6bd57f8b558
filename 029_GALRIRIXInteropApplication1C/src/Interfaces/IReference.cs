/*
 * Contract for a catalog item wrapper: find, select and walk items, read attributes, and create,
 * write or delete items. Code and Description are writable, while Parent and Owner are read-only.
 * Objects.Reference and Reference80 implement it. In Reference80, SelectItems opens a selection,
 * each GetItem moves it forward, and GetAttrib reads from that selection.
 */
using System;

namespace GALRIRIX.Interop.Application1C.Interfaces
{
	/// <summary>
	/// Summary description for IReference.
	/// </summary>
	public interface IReference : IBaseObject, IUpdate
	{
		string			Code
		{
			set;
			get;
		}
		string			Description
		{
			set;
			get;
		}
		IReference		Parent
		{
			get;
		}
		IReference		Owner
		{
			get;
		}
		string			Kind(params object[] args);
		string			KindPresent			();
		int				Level				();
		bool			IsGroup				();
		bool			BelongsToGroup		(IReference Group);
		bool			Choose				(params object[] Args);
		string			KindsForChoise		(params object[] Args);
		bool			SelectGroup			(bool Select);
		IReference		Currentltem			();
		string			FullCode			();
		string			FullDescr			();
		bool			Findltem			(IReference Reference);
		bool			FindByCode			(string Code, int Flag);
		bool			FindByDescr			(string Description, params object[] Args);
		bool			FindByAttribute		(string NameAttribute, object Value, bool FlagGlobalSearch);
		bool			SelectItems			();
		/// <summary>
		/// Reference80 ignores the flag and returns true once its selection object exists.
		/// </summary>
		bool			SelectItems			(bool Flag);
		bool			SelectItemsByAttribute(string NameProperty ,object ValueProperty, bool Flag, bool ModeGroup);
		bool			SelectItemsByAttribute(params object[] Args);
		bool			BackwardOrder		(bool Flag);
		/// <summary>
		/// In Reference80 this returns the host selection's Next result converted with
		/// Convert.ToBoolean, and the flag is ignored.
		/// </summary>
		bool			GetItem				(bool Flag);
		DateTime		UseDate				(DateTime Date, bool Flag);
		IReference		UseOwner			(IReference Parent, bool Flag);
		IReference		UseParent			();
		int				IncludeChildren		(bool Flag);
		void			OrderByCode			();
		void			OrderByDescr		();
		void			OrderByAttribute	(string NameAttribute);
		void			NewGroup			();
		string			CodePrefix			(string Prefix);
		void			SetNewCode			(string Prefix);
		void			SetType				(params object[] Args);
		void			New					();
		void			Write				();
		void			Delete				();
		bool			Locking				(bool Lock);
		bool			DeleteMark			();
		void			ClearDeleteMark		();
		/// <summary>
		/// In Reference80 this reads the named property from the selection, not from the wrapped
		/// catalog object.
		/// </summary>
		object			GetAttrib			(string NameAttrib);
		object			GetValue			(DateTime Date);
		object			GetValue();
		double			Selected			();
	}
}
