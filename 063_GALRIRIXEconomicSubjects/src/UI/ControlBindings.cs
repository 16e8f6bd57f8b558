/*
 * Fills a binding object's public TextBox and ComboBox fields with the same controls held in a
 * form's public fields, matching them by name through reflection. A form field named with a "txt"
 * or "cb" prefix also matches a binding field named without it. Public fields that are themselves
 * ControlBindings are bound against the same form in turn. BindControlsByNamesAndCheck fixes the
 * order: it binds, then throws if any field is still null, then subscribes handlers. After that,
 * any text or selection change in the whole tree raises the root's Changed event. The ReadOnly
 * setter spreads in the same way.
 */
namespace GALRIRIX.Economic.Subjects.UI
{
using System;
using System.Windows.Forms;
using System.Reflection;
using log4net;

/// <summary>
/// Summary description for GALRIRIX.Economic.Subjects.UI.ControlBindings.
/// </summary>
public class ControlBindings
{
  /// <summary>
  /// Used only by CheckFalse to log a field that stayed unbound.
  /// </summary>
  private static readonly ILog Log = LogManager.GetLogger(typeof(ControlBindings));

  /// <summary>
  /// A fallback for when no exact name matches: a form field "txtCity" binds to a binding field
  /// "City".
  /// </summary>
  private const string PrefixTextBox = "txt";
  private const string PrefixComboBox = "cb";

  /// <summary>
  /// Only form fields whose declared type is exactly TextBox or ComboBox are taken. Fields typed as
  /// a subclass are skipped.
  /// </summary>
  public static void BindControlsByNames(object tools, Control ctrl, FieldInfo[] fields)
  {
    foreach (FieldInfo fi in fields)
    {
      if (typeof(TextBox) == fi.FieldType)
        BindControlsByNames_TxtBox(tools, ctrl, fi);
      else if (typeof(ComboBox) == fi.FieldType)
        BindControlsByNames_CmbBox(tools, ctrl, fi);
    }
  }
  private static void BindControlsByNames_setFieldValue(object tools, Control ctrl, FieldInfo ctrl_fi, FieldInfo tool_fi)
  {
    // Copies the control reference, not its text, so the binding field and the form share one
    // control. If the form field is null, null is copied.
    object ctrl_value = ctrl_fi.GetValue(ctrl);
    tool_fi.SetValue(tools, ctrl_value);
  }
  private static FieldInfo BindControlsByNames_getFieldInfo(object tools, string name)
  {
    return BindControlsByNames_getFieldInfo(tools, typeof(TextBox), name);
  }
  private static FieldInfo BindControlsByNames_getComboBoxFieldInfo(object tools, string name)
  {
    return BindControlsByNames_getFieldInfo(tools, typeof(ComboBox), name);
  }
  private static FieldInfo BindControlsByNames_getFieldInfo(object tools, Type fieldType, string name)
  {
    // GetFields() with no flags returns only public fields, so private designer fields on either
    // side are never matched. The first field with both the wanted type and the wanted name wins.
    foreach (FieldInfo t_fi in tools.GetType().GetFields())
    {
      if (fieldType == t_fi.FieldType)
      {
        if (name == t_fi.Name)
          return t_fi;
      }
    }
    return null;
  }
  private static void BindControlsByNames_TxtBox(object tools, Control ctrl, FieldInfo ctrl_fi)
  {
    string ctrl_name = ctrl_fi.Name;
    // The exact name is tried first. Only if it is absent does the stripped name count, so
    // "txtCity" binds to a field "txtCity" in preference to "City".
    FieldInfo t_fi = BindControlsByNames_getFieldInfo(tools, ctrl_name);
    if (null != t_fi)
    {
      BindControlsByNames_setFieldValue(tools, ctrl, ctrl_fi, t_fi);
    }
    else if (ctrl_name.StartsWith(PrefixTextBox))
    {
      t_fi = BindControlsByNames_getFieldInfo(tools, ctrl_name.Substring(PrefixTextBox.Length));
      if (null != t_fi)
      {
        BindControlsByNames_setFieldValue(tools, ctrl, ctrl_fi, t_fi);
      }
    }
  }
  private static void BindControlsByNames_CmbBox(object tools, Control ctrl, FieldInfo ctrl_fi)
  {
    string ctrl_name = ctrl_fi.Name;
    FieldInfo t_fi = BindControlsByNames_getComboBoxFieldInfo(tools, ctrl_name);
    if (null != t_fi)
    {
      BindControlsByNames_setFieldValue(tools, ctrl, ctrl_fi, t_fi);
    }
    else if (ctrl_name.StartsWith(PrefixComboBox))
    {
      t_fi = BindControlsByNames_getComboBoxFieldInfo(tools, ctrl_name.Substring(PrefixComboBox.Length));
      if (null != t_fi)
      {
        BindControlsByNames_setFieldValue(tools, ctrl, ctrl_fi, t_fi);
      }
    }
  }
  
  public static void BindControlsByNames(object tools, Control ctrl)
  {
    // Reads the public fields of the form's runtime type, including those declared in base
    // classes.
    FieldInfo[] fields = ctrl.GetType().GetFields();
    BindControlsByNames(tools, ctrl, fields);
  }
  
  /* You should call 
   * tools.BindControlsByNamesAndCheck(...)
   * to bind controls names and check binding validity 
   */
  public virtual void BindControlsByNames(Control ctrl)
  {
    // Binds this object's own fields, then each non-null nested ControlBindings field against the
    // same form. Nested objects therefore match names in the same field set, and a null nested
    // field is skipped here.
    BindControlsByNames(this, ctrl);
    //Bind sub ctrls
    FieldInfo[] fields = this.GetType().GetFields();
    foreach (FieldInfo fi in fields)
    {      
      if (typeof(ControlBindings).IsAssignableFrom(fi.FieldType))
      {
        ControlBindings t_cb = fi.GetValue(this) as ControlBindings;
        if (null != t_cb)
          t_cb.BindControlsByNames(ctrl);
      }
    }
  }

  private bool CheckFalse(FieldInfo fi)
  {
    Log.ErrorFormat("Field \"{0}\" was not bind!", fi.Name); 
    return false;
  }

  /// <summary>
  /// True only when every public TextBox or ComboBox field (subclasses included) is non-null and
  /// every nested binding is non-null and itself valid. Logging happens only for a direct control
  /// field. A missing nested binding returns false silently.
  /// </summary>
  public virtual bool BindingIsValid
  {
    get
    {
      FieldInfo[] fields = this.GetType().GetFields();
      foreach (FieldInfo fi in fields)
      {
        if (typeof(ControlBindings).IsAssignableFrom(fi.FieldType))
        {
          ControlBindings t_cb = fi.GetValue(this) as ControlBindings;
          if (null == t_cb || !t_cb.BindingIsValid)
            return false;
        }
        else if (typeof(TextBox).IsAssignableFrom(fi.FieldType))
        {
          object t_o = fi.GetValue(this);
          if (null == t_o)
            return CheckFalse(fi);
        }
        else if (typeof(ComboBox).IsAssignableFrom(fi.FieldType))
        {
          object t_o = fi.GetValue(this);
          if (null == t_o)
            return CheckFalse(fi);
        }
      }
      return true;
    }
  }

  /// <summary>
  /// Each call adds one more subscription per control, so it should run once. A nested object's
  /// Changed is forwarded to this one, so the root raises Changed with the sender of the control
  /// that actually changed.
  /// </summary>
  public virtual void InitHandlers()
  {
    FieldInfo[] fields = this.GetType().GetFields();
    foreach (FieldInfo fi in fields)
    {
      if (typeof(ControlBindings).IsAssignableFrom(fi.FieldType))
      {
        ControlBindings t_cb = fi.GetValue(this) as ControlBindings;
        t_cb.InitHandlers();
        t_cb.Changed += cb_Changed;
      }
      else if (typeof(TextBox).IsAssignableFrom(fi.FieldType))
      {
        TextBox t_o = fi.GetValue(this) as TextBox;
        t_o.TextChanged += cb_Changed;
      }
      else if (typeof(ComboBox).IsAssignableFrom(fi.FieldType))
      {
        ComboBox t_o = fi.GetValue(this) as ComboBox;
        t_o.SelectedIndexChanged += cb_Changed;
      }
    }
  }

  /// <summary>
  /// This order is required: InitHandlers dereferences every control field, and CheckBinding makes
  /// sure none is null before that happens.
  /// </summary>
  public void BindControlsByNamesAndCheck(Control ctrl)
  {
    BindControlsByNames(ctrl);
    CheckBinding();
    InitHandlers();
  }
  
  private void CheckBinding()
  {
    if (!BindingIsValid)
      throw new Exception("Неполная привязка полей!");
  }
  
  /// <summary>
  /// Setter only. TextBoxes get ReadOnly, ComboBoxes are disabled (true disables them), and nested
  /// bindings receive the same value.
  /// </summary>
  public bool ReadOnly
  {
    set
    {
      FieldInfo[] fields = this.GetType().GetFields();
      foreach (FieldInfo fi in fields)
      {
        if (typeof(ControlBindings).IsAssignableFrom(fi.FieldType))
        {
          ((ControlBindings)fi.GetValue(this)).ReadOnly = value;
        }
        else if (typeof(TextBox).IsAssignableFrom(fi.FieldType))
        {
          ((TextBox)fi.GetValue(this)).ReadOnly = value;
        }
        else if (typeof(ComboBox).IsAssignableFrom(fi.FieldType))
        {
          ((ComboBox)fi.GetValue(this)).Enabled = !value;
        }
      }
    }
  }

  /// <summary>
  /// The backing delegate lets only this class raise the event, while subscribers use Changed.
  /// </summary>
  private event EventHandler Changed_Internal;
  public event EventHandler Changed
  {
    add
    {
      Changed_Internal += value;
    }
    remove
    {
      Changed_Internal -= value;
    }
  }
  private void cb_Changed(object sender, EventArgs e)
  {
    // A null delegate means no subscribers, so nothing is raised.
    if (null != Changed_Internal)
      Changed_Internal(sender, e);
  }
}
}
