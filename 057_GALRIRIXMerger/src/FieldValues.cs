using System.Windows.Forms;

namespace GALRIRIX.Merger{
/// <summary>
/// One field of a compared object. Old, New and Merged are read through the field specifier from
/// the matching object in m_ObjectValues.
/// </summary>
public class FieldValues 
	{
        private IFieldSpecifier m_FieldSpecifier = null;
		private IObjectValues m_ObjectValues = null;
	#region Свойства
		public IFieldSpecifier FieldSpecificator { get { return m_FieldSpecifier; } }
		public string Name { get { return m_FieldSpecifier.ReadableName; } }
        public string GroupName { get { return m_FieldSpecifier.ReadableGroupName; } }
		public string Old {	get	{	return m_FieldSpecifier.GetValue(m_ObjectValues.Old); } }
		public string New {	get	{	return m_FieldSpecifier.GetValue(m_ObjectValues.New); } }
		public string Merged {	
			get	{	return m_FieldSpecifier.GetValue(m_ObjectValues.Merged); }
			set	{	m_FieldSpecifier.SetValue(m_ObjectValues.Merged, value); }
		}
	#endregion
	#region Конструктор
		public FieldValues(IObjectValues ovalues, IFieldSpecifier FieldSpec)
		{
			m_ObjectValues = ovalues;
			m_FieldSpecifier = FieldSpec;
		}
	#endregion
	#region Методы
		/// <summary>
		/// Prefers New when it is longer than Old, equal to it, or Old is empty. For example Old
		/// "Ann" with New "Anna" gives "Anna"; different values of equal length return false. If
		/// New is null and Old is not empty, Old is kept.
		/// </summary>
		public bool DefaultMerge()
		{
			if( Old == null || (New != null && New.Length > Old.Length) || New == Old || Old == "" )
			{
				Merged = New;
				return true;
			}
			else if( New == null || Old.Length > New.Length || New == "" )
			{
				Merged = Old;
				return true;
			}
			else
			{
				return false;
			}
		}
        public virtual void	DefaultMergeWithOldObj()
        {
            if(! DefaultMerge())
                Merged = Old;
        }
        public virtual void	DefaultMergeWithNewObj()
		{
			if( ! DefaultMerge() )
				Merged = New;
		}
        public Control CreateEditor()
        {
            return m_FieldSpecifier.CreateEditor();
        }
        public bool IsKeyField() {
            return m_FieldSpecifier.IsKeyField;
        }
	#endregion
	}
}
