/*
 * Reads and writes a named string member of any object by reflection, and describes the field with
 * the names passed to the constructor. Key status comes from the public m_IsKeyField flag, which
 * subclasses set.
 */
using System;
using System.Windows.Forms;

namespace GALRIRIX.Merger
{
	public class SimpleStringFieldSpecifier :  IFieldSpecifier
	{
		public bool m_IsKeyField;
		public string m_ReadableGroupName;
		public string m_ReadableName;
		public string m_Name;
		

		#region –еализаци€ IFieldSpecifier
		
		public string ReadableGroupName
		{
			get{	return m_ReadableGroupName;}
		}

		public string ReadableName
		{
			get{	return m_ReadableName;	}
		}

		public string Name
		{
			get{	return m_Name;}
		}

		
		
		#endregion

		#region ≈ще не переопределЄнный функционал
		public SimpleStringFieldSpecifier( string rgn, string rn, string n)
		{
			m_ReadableGroupName = rgn;
			m_ReadableName = rn;
			m_Name = n;			
		}

		public string GetValue( object o )
		{
			System.Type type = o.GetType();
			System.Reflection.PropertyInfo propertyInfo;
			// A public property of that name is tried first, then a public field.
			propertyInfo = type.GetProperty(m_Name);
			if (propertyInfo != null)
			{
				// The member must hold a string, or the cast throws.
				return (string) propertyInfo.GetValue(o, null);
			}
			else
			{
				return (string) type.GetField(m_Name).GetValue(o);
			}
		}

		public void SetValue( object o, string txt )
		{
			System.Type type = o.GetType();
			System.Reflection.PropertyInfo propertyInfo;
			propertyInfo = type.GetProperty(m_Name);
			if (propertyInfo != null)
			{
				// Writes use the same lookup order as GetValue.
				propertyInfo.SetValue(o, txt, null);
			}
			else
			{
				type.GetField(m_Name).SetValue(o, txt);
			}
		}

		public virtual Control CreateEditor()
		{			
			return new TextBox();
		}

		public virtual bool CanBeEditedInPlace
		{
			get{	return true; }
		}

		public bool IsKeyField
		{
			get{	return m_IsKeyField; }
		}
		#endregion
	}
}
