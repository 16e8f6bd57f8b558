/*
 * Wraps a 1C query object: parameters and execution go through the methods УстановитьПараметр and
 * Выполнить, and the text through the "Text" property.
 */
using GALRIRIX.Interop.Application1C.Interfaces;

namespace GALRIRIX.Interop.Application1C.Objects
{
	public class Query:BaseObject,IQuery
	{
		#region IQuery Members

		public Query(object parent):base(parent){}

		public void SetParameter(string name, object parameter)
		{
			InvokeMethod("УстановитьПараметр",name,parameter);
		}

		public string Text
		{
			get{return (string)GetProperty("Text");}
			set{SetProperty("Text",value);}
		}
		public object Execute()
		{
			return InvokeMethod("Выполнить");
		}
		#endregion
	}
}
