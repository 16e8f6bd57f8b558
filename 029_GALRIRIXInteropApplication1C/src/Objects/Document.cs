/*
 * Wraps one document object: properties are read and written through GetProperty and SetProperty,
 * and methods run through InvokeMethod, each under its English name. Numeric truth values come
 * back as bool through TypesUtils.DoubleToBool. The Operation property creates a single Operation
 * wrapper lazily and reuses it, while CurrentDocument builds a new Document wrapper on every call.
 */
using System;
using GALRIRIX.Interop.Application1C.Interfaces;

namespace GALRIRIX.Interop.Application1C.Objects
{
	/// <summary>
	/// предоставляет доступ к объектам документов
	/// </summary>
	public class Document:BaseObject,IDocument
	{
		/// <summary>
		/// Created on the first Operation read and kept for as long as this document wrapper lives.
		/// </summary>
		private Operation oper_cash;
		public Document(object parent):base(parent){}
		#region IDocument Members

		public string DocNum
		{
			get { return (string)GetProperty("DocNum");  }
			set { SetProperty("DocNum",value);}
		}
		public DateTime DocDate
		{
			get { return (DateTime)GetProperty("DocDate");}
			set { SetProperty("DocDate",value);}
		}

		public IOperation Operation
		{
			get 
			{
				// Only the first read creates the wrapper; later reads reuse it and pass the newly
				// read "Operation" value to Update.
				if(oper_cash==null)
					oper_cash=new Operation(this);
				return (IOperation)oper_cash.Update(GetProperty("Operation"));
			}
		}

		public string Kind()
		{
			return (string)InvokeMethod("Kind");
		}
		public string KindPresent()
		{
			return (string)InvokeMethod("KindPresent");
		}
		public bool IsTransacted()
		{
			return TypesUtils.DoubleToBool(InvokeMethod("IsTransacted"));
		}
		public IDocument CurrentDocument()
		{
			// Unlike the cached Operation, a fresh Document wrapper is built on each call.
			return (IDocument)new Document(this).Update(InvokeMethod("CurrentDocument"));
		}
		public double Total(string NameAttrib)
		{
			return (double)InvokeMethod("Total",NameAttrib);
		}
		public bool FindDocument(IDocument Document)
		{
			// Only Document.Value is passed on, so a null argument throws before anything is
			// invoked.
			return TypesUtils.DoubleToBool(InvokeMethod("FindDocument",Document.Value));
		}
		public bool FindByNum(string Number, DateTime Date)
		{
			return TypesUtils.DoubleToBool(InvokeMethod("FindByNum",Number,Date));
		}
		public object GetAttrib(string Name)
		{
			return InvokeMethod("GetAttrib",Name);
		}
		public void SetAttrib(string Name, object Value)
		{
			InvokeMethod("SetAttrib",Name,Value);
		}
		public bool SelectLines()
		{
			return TypesUtils.DoubleToBool(InvokeMethod("SelectLines"));
		}
		public bool GetLine()
		{
			return TypesUtils.DoubleToBool(InvokeMethod("GetLine"));
		}
		#endregion
	}
}
