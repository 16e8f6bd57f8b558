/*
 * Contract for a document wrapper. Number and date are read-write, attributes are read and written
 * by name, and lines are reached through SelectLines and GetLine. Operation gives the linked
 * IOperation, whose Document property points the other way.
 */
using System;

namespace GALRIRIX.Interop.Application1C.Interfaces
{
	/// <summary>
	/// Summary description for IDocument.
	/// </summary>
	public interface IDocument : IBaseObject
	{
		string			DocNum
		{
			set;
			get;
		}
		DateTime		DocDate
		{
			set; 
			get;
		}
		IOperation		Operation
		{
			get;
		}
		string			Kind				();
		string			KindPresent			();
		bool			IsTransacted		();
		IDocument		CurrentDocument		();
		double			Total				(string NameAttrib);
		bool			FindDocument		(IDocument Document);
		bool			FindByNum			(string Number, DateTime Date);
		object			GetAttrib			(string Name);
		void			SetAttrib			(string Name,  object Value);
		bool			SelectLines			();
		bool			GetLine				();
	}
}
