/*
 * Holds edits to one field of one object in memory until SaveData writes them back. The
 * constructor reads the current value through the wrapped specifier. After that, GetValue and
 * SetValue on that same object touch only the cached string, while calls for any other object go
 * straight through. All descriptive members are delegated.
 */
using System.Windows.Forms;

namespace GALRIRIX.Merger
{
	public class BufferedFieldSpecifier : IFieldSpecifier
	{
		IFieldSpecifier ps;
		object restrictedObject;
		string cachedValue;
		
		public BufferedFieldSpecifier( IFieldSpecifier spec, object o)
		{
			Init( spec, o );
		}

		private void Init( IFieldSpecifier spec, object o)
		{
			ps = spec;
			restrictedObject = o;
			cachedValue = ps.GetValue( restrictedObject );
		}

		public void SaveData()
		{
			ps.SetValue( restrictedObject, cachedValue );					
		}

		#region высокоуровневый интерфейс

		public string ReadableGroupName
		{
			get{ return ps.ReadableGroupName;}
		}

		public string ReadableName
		{
			get{ return ps.ReadableName; }
		}

		public string Name
		{
			get{ return ps.Name;	}
		}

		public bool IsKeyField
		{
			get{ return ps.IsKeyField; }
		}

		public bool CanBeEditedInPlace
		{
			get{ return ps.CanBeEditedInPlace; }
		}


		public string GetValue( object o)
		{
			// This is a reference comparison, so an equal but distinct object is not buffered.
			if( o != restrictedObject )
			{
				return ps.GetValue(o);
			}
			else
			{
				return cachedValue;
			}
		}

		public void SetValue( object o, string txt )
		{
			if( o != restrictedObject )
			{
				ps.SetValue( o, txt);
			}
			else
			{
				cachedValue = txt;
			}
		}

		public Control CreateEditor()
		{
			return ps.CreateEditor();
		}

		#endregion
	}
}
