/*
 * A base class fills its own public TextBox and ComboBox fields by reflection, taking the controls
 * from a form's fields of matching name and type. A subclass declares such fields, and possibly
 * nested ControlBindings, then calls BindControlsByNamesAndCheck with the form. That call copies
 * the references from the form, throws if any field is still null, and then attaches handlers so
 * the Changed event reports edits from any bound control, nested ones included. ReadOnly locks or
 * unlocks every bound control through the same recursive walk over public fields.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using System.Reflection;
using log4net;

namespace GALRIRIX.Economic.Subjects.UI
{
	/// <summary>
	/// Summary description for Control_Bindings.
	/// </summary>
	public class ControlBindings
	{
        static private ILog m_Logger = log4net.LogManager.GetLogger(typeof(ControlBindings));
        /// <summary>
        /// These prefixes are stripped from a form field's name for a second lookup, so form field
        /// "txtName" can fill a target field "Name".
        /// </summary>
        const string TextBoxPrefix = "txt";
        const string ComboBoxPrefix = "cb";

		public static void BindControlsByNames(object tools, Control ctrl, FieldInfo[] fields)
		{
			// Only fields whose declared type is exactly TextBox or ComboBox are bound, so a field
			// typed as a subclass is passed over; other fields are ignored.
			foreach(FieldInfo f in fields)
			{
                if (typeof(System.Windows.Forms.TextBox) == f.FieldType)
                {
                    BindTextBoxToCorrespondedField(tools, ctrl, f);
                }
                else if (typeof(System.Windows.Forms.ComboBox) == f.FieldType)
                {
                    BindComboBoxToCorrespondedField(tools, ctrl, f);
                }
            }
		}

		public static void BindControlFieldsAndTools(object tools, Control ctrl, FieldInfo Field, FieldInfo ToolsField)
		{
			// The control reference read from the form's field is stored into the target's field,
			// and nothing is subscribed here.
			object val = Field.GetValue(ctrl);
			ToolsField.SetValue(tools, val);
		}

        /// <summary>
        /// TextBox by Name
        /// </summary>
        /// <param name="tools"></param>
        /// <param name="Name"></param>
        /// <returns></returns>
		private static FieldInfo GetTextBoxFieldByName(object tools, string Name)
		{
            return GetFieldInfoByNameAndType(tools, typeof(System.Windows.Forms.TextBox), Name);
        }
        /// <summary>
        /// Combo by Name
        /// </summary>
        /// <param name="tools"></param>
        /// <param name="Name"></param>
        /// <returns></returns>
        private static FieldInfo GetComboBoxFieldByName(object tools, string Name)
        {
            return GetFieldInfoByNameAndType(tools, typeof(System.Windows.Forms.ComboBox), Name);
        }
        /// <summary>
        /// control by Name
        /// </summary>
        /// <param name="tools"></param>
        /// <param name="Name"></param>
        /// <param name="tp"></param>
        /// <returns></returns>
        private static FieldInfo GetFieldInfoByNameAndType(object tools, System.Type tp, string Name)
        {
            // GetFields without flags returns only public fields, so private or protected targets
            // are never found. Both name and exact type must match, and null means no match.
            FieldInfo[] fields = tools.GetType().GetFields();
            foreach (FieldInfo f in fields)
            {
                if (tp == f.FieldType && Name == f.Name)
                    return f;
            }
            return null;
        }

        private static void BindTextBoxToCorrespondedField(object tools, Control ctrl, FieldInfo f)
        {
            string s = f.Name;
            // The exact name wins over the prefix-stripped one. A form field "txtCity" goes to a
            // target "txtCity" if there is one, and otherwise to "City". A form field without the
            // prefix gets only the exact lookup.
            FieldInfo tools_field = GetTextBoxFieldByName(tools, s);
            if (null != tools_field)
            {
                BindControlFieldsAndTools(tools, ctrl, f, tools_field);
            }
            else if (s.StartsWith(TextBoxPrefix))
            {
                tools_field = GetTextBoxFieldByName(tools, s.Substring(TextBoxPrefix.Length));
                if (null != tools_field)
                    BindControlFieldsAndTools(tools, ctrl, f, tools_field);
            }
        }
        private static void BindComboBoxToCorrespondedField(object tools, Control ctrl, FieldInfo f)
        {
            string s = f.Name;
            FieldInfo tools_field = GetComboBoxFieldByName(tools, s);

            if (null != tools_field)
            {
                BindControlFieldsAndTools(tools, ctrl, f, tools_field);
            }
            else if (s.StartsWith(ComboBoxPrefix))
            {
                tools_field = GetComboBoxFieldByName(tools, s.Substring(ComboBoxPrefix.Length));
                if (null != tools_field)
                    BindControlFieldsAndTools(tools, ctrl, f, tools_field);
            }
        }

        /// <summary>
        /// привязка всех полей формы к полям обьекта
        /// (по одноименным полям, ControlBingins не учитываются)
        /// </summary>
        /// <param name="tools"></param>
        /// <param name="ctrl"></param>
		public static void BindControlsByNames(object tools, Control ctrl)
		{
            System.Type ctrl_type = ctrl.GetType();
			// Only the form's public fields take part, so controls held in private designer fields
			// are not bound.
			FieldInfo[] fields = ctrl_type.GetFields();
            BindControlsByNames(tools, ctrl, fields);
		}

        public virtual void BindControlsByNames(Control ctrl)
        {
            // This call resolves to the static overload with this as the target. The binding is
            // then repeated against the same form for each non-null nested ControlBindings field.
            BindControlsByNames(this, ctrl);

            System.Type tp = this.GetType();
            FieldInfo[] fields = tp.GetFields();
            foreach (FieldInfo f in fields)
            {
                if (typeof(ControlBindings).IsAssignableFrom(f.FieldType))
                {
                    ControlBindings extraBinding = f.GetValue(this) as ControlBindings;
                    if (extraBinding != null) extraBinding.BindControlsByNames(ctrl);
                }
            }
        }

        private bool FailBindingField(FieldInfo f)
        {
            m_Logger.ErrorFormat("Field \"{0}\" was not bind!", f.Name);
            return false;
        }

		/// <summary>
		/// Проверяет корректность заполнения привязок
		/// </summary>
		/// <returns>true - проверку прошло полностью </returns>
		public virtual bool BindingIsValid
		{
			get 
			{
				System.Type tp = this.GetType();
				FieldInfo[] fields = tp.GetFields();
				foreach(FieldInfo f in fields)
				{
					// Nested bindings are checked recursively and fail on null without logging,
					// while a null TextBox or ComboBox field is logged and fails. The first
					// failure ends the check. These tests use IsAssignableFrom, so subclass-typed
					// fields are checked too.
					if(typeof(ControlBindings).IsAssignableFrom(f.FieldType))
					{
						ControlBindings extraBinding = f.GetValue(this) as ControlBindings;
						if(extraBinding == null || !extraBinding.BindingIsValid)
							return false;
					}
					else if(typeof(System.Windows.Forms.TextBox).IsAssignableFrom(f.FieldType))
					{
                        object b = f.GetValue(this);
                        if (b == null)
                            return FailBindingField(f);
					}
                    else if (typeof(System.Windows.Forms.ComboBox).IsAssignableFrom(f.FieldType))
                    {
                        object b = f.GetValue(this);
                        if (b == null)
                            return FailBindingField(f);
                    }
				}
				return true;
			}
		}

		public virtual void InitHandlers()
		{
			System.Type tp = this.GetType();
			FieldInfo[] fields = tp.GetFields();
			foreach(FieldInfo f in fields)
			{
				// Nested bindings get their own handlers first, and their Changed event is
				// forwarded through this object's OnChange. Each call adds new subscriptions, so
				// calling it twice makes every edit raise Changed twice.
				if(typeof(ControlBindings).IsAssignableFrom(f.FieldType))
				{
					ControlBindings extraBinding = f.GetValue(this) as ControlBindings;
					extraBinding.InitHandlers();
					extraBinding.Changed+=new EventHandler(OnChange);
				}
				else if(typeof(System.Windows.Forms.TextBox).IsAssignableFrom(f.FieldType))
				{
					TextBox c=(TextBox)f.GetValue(this);
					c.TextChanged+=new EventHandler(OnChange);
				}
				else if(typeof(System.Windows.Forms.ComboBox).IsAssignableFrom(f.FieldType))
				{
					ComboBox c=(ComboBox)f.GetValue(this);
					c.SelectedIndexChanged+=new EventHandler(OnChange);
				}
			}
		}

	    public void BindControlsByNamesAndCheck(Control ctrl)
	    {
		    // Handlers are attached only after the check, because InitHandlers reads every bound
		    // field and subscribes to it.
		    BindControlsByNames(ctrl);
		    CheckBinds();
		    InitHandlers();
	    }

	    private void CheckBinds()
		{
			if(!BindingIsValid)
				throw new Exception("Неполная привязка полей!");
		}

		public bool ReadOnly
		{
			set
			{
				System.Type tp = this.GetType();
				FieldInfo[] fields = tp.GetFields();
				foreach(FieldInfo f in fields)
				{
					// Text boxes become read-only and combo boxes are disabled instead, and nested
					// bindings receive the same value.
					if(typeof(ControlBindings).IsAssignableFrom(f.FieldType))
					{
						ControlBindings extraBinding = (ControlBindings)f.GetValue(this);
						extraBinding.ReadOnly = value;
					}
					else if(typeof(System.Windows.Forms.TextBox).IsAssignableFrom(f.FieldType))
					{
						TextBox c=(TextBox)f.GetValue(this);
						c.ReadOnly=value;
					}
					else if(typeof(System.Windows.Forms.ComboBox).IsAssignableFrom(f.FieldType))
					{
						ComboBox c=(ComboBox)f.GetValue(this);
						c.Enabled=!value;
					}
				}
			}
		}

        // сообщает об изменении данных в каком-либо привязанном поле
		public event EventHandler Changed;
		private void OnChange(object sender, EventArgs e)
		{
			// The original control, or the sender passed up from a nested binding, is handed on as
			// sender, so subscribers can tell which control changed.
			if(Changed!=null)
				Changed(sender,e);
		}
	}
}
