/*
 * Wraps a catalog object and forwards each IReference member by its English name to GetProperty,
 * SetProperty or InvokeMethod. Most bool flags are sent as numbers through
 * TypesUtils.BoolToDouble, and every bool result is converted back with DoubleToBool. Parent and
 * Owner each reuse one lazily created wrapper that is updated with the property just read, while
 * Currentltem, UseOwner and UseParent build a new wrapper on each call. SelectItems(bool), GetItem
 * and GetAttrib are virtual, so subclasses can change how items are selected and read.
 */
using System;
using GALRIRIX.Interop.Application1C.Interfaces;

namespace GALRIRIX.Interop.Application1C.Objects
{
	/// <summary>
	/// Реализует внутренний класс, опирающийся на COM-сервер и предоставляет ссылочные свойства объектов в 1С v.8
	/// Справочники
	/// 1C:Enterprise 8.0. Встроенные функции языка
	/// http://www.1c.ru/catalog/downloads/doc80r1/DOC/html/_BOOKS/LANG/Sintaks_languages_i_funktsii_vstroennogo_jazy.htm
	/// </summary>
	public class Reference:BaseObject,IReference
	{
		#region fields

		/// <summary>
		/// Parent and Owner keep separate wrappers, so reading one never replaces the object
		/// returned for the other.
		/// </summary>
		private Reference refer_cash;
		private Reference refero_cash;
		public Reference(object parent):base(parent){}
		#endregion
		#region IReference Members

		public string Code
		{
			// The cast needs a string; a value of any other type throws InvalidCastException.
			get { return (string)GetProperty("Code");}
			set { SetProperty("Code",value);}
		}
		public string Description
		{
			get {return (string)GetProperty("Description");}
			set {SetProperty("Description",value);}
		}
		public IReference Parent
		{
			get 
			{
				if(refer_cash==null)
					refer_cash=new Reference(this);
				return (IReference)refer_cash.Update(GetProperty("Parent"));
			}
            
		}
		public IReference Owner
		{
			get
			{
				if(refero_cash==null)
					refero_cash=new Reference(this);
				return (IReference)refero_cash.Update(GetProperty("Owner"));
			}
		}
		public string Kind(params object [] Args)
		{
			return (string)InvokeMethod("Kind",Args);
		}
		public string KindPresent()
		{
			return (string)InvokeMethod("KindPresent");
		}
		public int Level()
		{
			// Convert.ToInt32 accepts any numeric type and rounds to the nearest integer, with
			// halves going to the even number: 2.0 gives 2 and 2.5 gives 2.
			return Convert.ToInt32(InvokeMethod("Level"));
		}
		public bool IsGroup()
		{
			return TypesUtils.DoubleToBool(InvokeMethod("IsGroup"));
		}
		public bool BelongsToGroup(IReference Group)
		{
			// Only Group.Value is sent, so a null Group throws before the call.
			return TypesUtils.DoubleToBool(InvokeMethod("BelongsToGroup",Group.Value));
		}
		public bool Choose(params object [] Args)
		{
			return TypesUtils.DoubleToBool(InvokeMethod("Choose",Args));
		}
		public string KindsForChoise(params object [] Args)
		{
			return (string)InvokeMethod("KindsForChoise",Args);
		}
		public bool SelectGroup(bool Select)
		{
			return TypesUtils.DoubleToBool(InvokeMethod("SelectGroup",Select));
		}
		public IReference Currentltem()
		{
			// A new wrapper is built for each call.
			return (IReference)new Reference(this).Update(InvokeMethod("Currentltem"));
		}
		public string FullCode()
		{
			return (string)InvokeMethod("FullCode");
		}
		public string FullDescr()
		{
			return (string)InvokeMethod("FullDescr");
		}
		public bool Findltem(IReference Reference)
		{
			return TypesUtils.DoubleToBool(InvokeMethod("Findltem",Reference.Value));
		}
		public bool FindByCode(string Code,int Flag)
		{
			return TypesUtils.DoubleToBool(InvokeMethod("FindByCode",Code,Flag));
		}
		/// <summary>
		/// Puts Description first and then the extra arguments: FindByDescr("X", 1) sends {"X", 1},
		/// and with no extras just {"X"}. A null Args array throws on its Length.
		/// </summary>
		public bool FindByDescr(string Description, params object [] Args)
		{
			object [] allArgs = new object[Args.Length + 1];
			allArgs[0] = Description;
			Args.CopyTo(allArgs, 1);
			return TypesUtils.DoubleToBool(InvokeMethod("FindByDescr",allArgs));
		}
		public bool FindByAttribute(string NameAttribute,object Value,bool FlagGlobalSearch)
		{
			return TypesUtils.DoubleToBool(InvokeMethod("FindByAttribute",NameAttribute,Value,FlagGlobalSearch));
		}
		public bool SelectItems()
		{
			// Uses true as the default flag and goes through the virtual overload, so a subclass
			// override applies here too.
			return SelectItems(true);
		}
		public virtual bool SelectItems(bool Flag)
		{
			return TypesUtils.DoubleToBool(InvokeMethod("SelectItems",TypesUtils.BoolToDouble(Flag)));
		}
		public bool SelectItemsByAttribute(string NameProperty, object ValueProperty, bool Flag, bool ModeGroup)
		{
			// Packs the four values into one array, converting both flags to numbers, then calls
			// the params overload, which sends that array as the argument list.
			return SelectItemsByAttribute(new object[]{NameProperty,ValueProperty,TypesUtils.BoolToDouble(Flag),TypesUtils.BoolToDouble(ModeGroup)  });
		}
		public bool SelectItemsByAttribute(params object [] Args)
		{
			return TypesUtils.DoubleToBool(InvokeMethod("SelectItemsByAttribute",Args));
		}
		public bool BackwardOrder(bool Flag)
		{
			return TypesUtils.DoubleToBool(InvokeMethod("BackwardOrder",TypesUtils.BoolToDouble(Flag)));
		}
		/// <summary>
		/// InternalDispose runs before the step to the next item. An override replaces the whole
		/// body, including that call.
		/// </summary>
		public virtual bool GetItem(bool Flag)
		{
            InternalDispose();
            return TypesUtils.DoubleToBool(InvokeMethod("GetItem", TypesUtils.BoolToDouble(Flag)));
        }
		public DateTime UseDate(DateTime Date, bool Flag)
		{
			// The result is unboxed as DateTime, so any other returned type throws
			// InvalidCastException.
			return (DateTime)InvokeMethod("UseDate",Date,TypesUtils.BoolToDouble(Flag));
		}
		public IReference UseOwner(IReference Parent, bool Flag)
		{
			// Sends only Parent.Value and the numeric flag, and wraps the returned value in a new
			// Reference on each call.
			return (IReference)new Reference(this).Update(InvokeMethod("UseOwner",Parent.Value,TypesUtils.BoolToDouble(Flag)));
		}
		public IReference UseParent()
		{
			return (IReference)new Reference(this).Update(InvokeMethod("UseParent"));
		}
		public int IncludeChildren(bool Flag)
		{
			return (int)InvokeMethod("IncludeChildren",TypesUtils.BoolToDouble(Flag));
		}
		public void OrderByCode()
		{
			InvokeMethod("OrderByCode");
		}
		public void OrderByDescr()
		{
			InvokeMethod("OrderByDescr");
		}
		public void OrderByAttribute(string NameAttribute)
		{
			InvokeMethod("OrderByAttribute",NameAttribute);
		}
		public void NewGroup()
		{
			InvokeMethod("NewGroup");
		}
		public string CodePrefix(string Prefix)
		{
			return (string)InvokeMethod("CodePrefix",Prefix);
		}
		public void SetNewCode(string Prefix)
		{
			InvokeMethod("SetNewCode",Prefix);
		}
		public void SetType(params object [] Args)
		{
			InvokeMethod("SetType",Args);
		}
		public void New()
		{
            InvokeMethod("New");
		}
		public void Write()
		{
			InvokeMethod("Write");
		}
		public void Delete()
		{
			InvokeMethod("Delete");
		}
		public bool Locking(bool Lock)
		{
			return TypesUtils.DoubleToBool(InvokeMethod("Locking",TypesUtils.BoolToDouble(Lock)));
		}
		public bool DeleteMark()
		{
			return TypesUtils.DoubleToBool(InvokeMethod("DeleteMark"));
		}
		public void ClearDeleteMark()
		{
			InvokeMethod("ClearDeleteMark");
		}
		public virtual object GetAttrib(string NameAttrib)
		{
			return InvokeMethod("GetAttrib",NameAttrib);
		}
		public object GetValue(DateTime Date)
		{
			return InvokeMethod("GetValue",Date);
		}
		public object GetValue()
		{
			return InvokeMethod("GetValue");
		}
		/// <summary>
		/// Returns the raw double rather than converting it to bool as the other checks do.
		/// </summary>
		public double Selected()
		{
			return (double)InvokeMethod("Selected");
		}
		#endregion
	}
}
