/*
 * Field specifiers read and write one named string member of an object and supply an editor
 * control for it. SimpleStringFieldSpecifier looks up a public property by name and falls back to
 * a public field of that name. Its key and multi-line subclasses change only the key flag, or the
 * editor and in-place editing. AChildFieldSpecifier sends reads and writes to a child object
 * chosen by a subclass. BufferedFieldSpecifier keeps one object's value in memory until SaveData
 * writes it back through the wrapped specifier.
 */
using System;
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;

namespace GALRIRIX.Merger
{
	//////// Декораторы и т.п. ////////
	public abstract class AChildFieldSpecifier : IFieldSpecifier
	{
		string rgName;
		IFieldSpecifier spec;

		public static IFieldSpecifier PrepareFields;

		public AChildFieldSpecifier(string rgn, IFieldSpecifier spec)
		{
			this.rgName = rgn;
			this.spec = spec;
		}
		/// <summary>
		/// Subclasses return the object whose member the wrapped specifier reads or writes;
		/// GetValue and SetValue pass this result straight on.
		/// </summary>
		public abstract object GetChild(object o);
		public Control CreateEditor()
		{
			return spec.CreateEditor();
		}
		public string GetValue(object o)
		{
			return spec.GetValue(GetChild(o));
		}
		public void SetValue(object o, string txt)
		{
			spec.SetValue(GetChild(o), txt);
		}
		public string ReadableGroupName
		{ get { return rgName; } }
		public string ReadableName
		{ get { return spec.ReadableName; } }
		public string Name
		{ get { return spec.Name; } }
		public bool CanBeEditedInPlace
		{ get { return spec.CanBeEditedInPlace; } }
		public bool IsKeyField
		{ get { return spec.IsKeyField; } }
	}


	
	public class SimpleStringFieldSpecifier : IFieldSpecifier
	{
		public string m_ReadableGroupName;
		public string m_ReadableName;
		public string m_Name;

		public string ReadableGroupName
		{ get { return m_ReadableGroupName; } }

		public string ReadableName
		{ get { return m_ReadableName; } }

		public string Name
		{ get { return m_Name; } }

		public bool m_IsKeyField = false;

		public SimpleStringFieldSpecifier(string rgn, string rn, string n)
		{
			m_ReadableGroupName=rgn;
			m_ReadableName = rn;
			m_Name = n;
		}

		/// <summary>
		/// The property is checked before the field, so if both exist with this name the property
		/// wins. The value is cast to string, so the member must hold a string or null.
		/// </summary>
		public string GetValue(object o)
		{
            Type oType = o.GetType();
            PropertyInfo propInfo = oType.GetProperty(m_Name);

            if (propInfo != null)
            {
                return (string)propInfo.GetValue(o, null);
            }
            else
            {
                FieldInfo fieldInfo = oType.GetField(m_Name);

                return (string)fieldInfo.GetValue(o);
            }
		}

        /// <summary>
        /// Uses the same property-then-field lookup as GetValue, so a value that is written is read
        /// back from the same member.
        /// </summary>
        public void SetValue(object o, string txt)
        {
            Type oType = o.GetType();
            PropertyInfo propInfo = oType.GetProperty(m_Name);
            if (propInfo != null)
            {
                propInfo.SetValue(o, txt, null);
            }
            else
            {
                FieldInfo fieldInfo = oType.GetField(m_Name);
                fieldInfo.SetValue(o, txt);
            }
        }

        public virtual Control CreateEditor()
        {
			return new TextBox();
		}

		public virtual bool CanBeEditedInPlace
		{ 
			get { return true; }
		}
        public bool IsKeyField
        {
            get { return m_IsKeyField; }
        }
	}

    public class KeyStringFieldSpecifier : SimpleStringFieldSpecifier {
	
		#region KeyStringFieldSpecifier
		/// <summary>
		/// Differs from the base only by setting the key flag, so IsKeyField reports true.
		/// </summary>
		public KeyStringFieldSpecifier(string rgn, string rn, string n):base(rgn,rn,n)
		{
			m_IsKeyField = true;
		}

		#endregion

	}

	public class MultiLineStringFieldSpecifier : SimpleStringFieldSpecifier
	{
		public MultiLineStringFieldSpecifier(string rgn, string rn, string n) : base(rgn,rn,n)
		{
		}

		public override Control CreateEditor()
		{
			TextBox txt = new TextBox();
			Size s = txt.Size;
			// Width is doubled and height multiplied by five; for example, a 100×20 box becomes
			// 200×100.
			txt.Size=new Size(s.Width*2,s.Height*5);
			txt.ScrollBars = ScrollBars.Both;
			txt.WordWrap=false;
			txt.AcceptsReturn = true;
			txt.AcceptsTab = true;
			txt.Multiline=true;
			return txt;
		}

		/// <summary>
		/// Pairs with the large multi-line editor above; the base class returns true.
		/// </summary>
		public override bool CanBeEditedInPlace
		{ 
			get { return false; }
		}
	}

	public class BufferedFieldSpecifier : IFieldSpecifier
	{
		IFieldSpecifier spec;
		object bufferedObject;
		string bufferedValue;

		public BufferedFieldSpecifier(IFieldSpecifier spec, object o)
		{
			Init(spec, o);
		}

		/// <summary>
		/// The value is read once, here, so later changes made to the object by other means are not
		/// seen by GetValue until a new buffer is built.
		/// </summary>
		private void Init(IFieldSpecifier spec, object o)
		{
			this.spec = spec;
			bufferedObject = o;
			bufferedValue = spec.GetValue(bufferedObject);
		}

		/// <summary>
		/// Edits reach the object only when this is called; until then they live only in
		/// bufferedValue.
		/// </summary>
		public void SaveData()
		{
			spec.SetValue(bufferedObject, bufferedValue);
		}

		#region IFieldSpecifier Members
		public string ReadableGroupName
		{ get { return spec.ReadableGroupName; } }
		public string ReadableName
		{ get { return spec.ReadableName; } }
		public string Name
		{ get { return spec.Name; } }
		public bool IsKeyField
		{ get { return spec.IsKeyField; } }
		public bool CanBeEditedInPlace
		{ get { return spec.CanBeEditedInPlace; } }
		
		public string GetValue(object o)
		{
			// The check compares references: only the exact object given at construction is
			// buffered, and any other object, even an equal one, goes to the wrapped specifier.
			return o==bufferedObject? bufferedValue:spec.GetValue(o);
		}
		public void SetValue(object o, string txt)
		{
			// Buffered writes go to memory only; SaveData must follow for them to reach the
			// object.
			if(o==bufferedObject)
			{
				bufferedValue=txt;
			}
			else
			{
				spec.SetValue(o, txt);
			}
		}
		public Control CreateEditor()
		{
			return spec.CreateEditor();
		}
		#endregion

	}
}
