using System;
using GALRIRIX.Merger;
using System.Windows.Forms;
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Subjects.Merger
{
    ///<summary>
    ///Класс определяет поведение специальных пользовательских полей.
    ///</summary>
    public class CustomFieldSpecifier : IFieldSpecifier
    {
        ///<summary>
        ///Редактируется в таблице (DataGridView).
        ///</summary>
        public bool CanBeEditedInPlace
        {
            // Custom fields are edited in the grid cell, like SimpleDateTimeFieldSpecifier.
            get { return true; }
        }
        ///<summary>
        ///Является ли это поле ключевым.
        ///</summary>
        public bool IsKeyField
        {
            get { return false; }
        }
        ///<summary>
        ///Имя поля.
        ///</summary>
        public string Name
        {
            get
            {
                return m_Name;
            }
            set
            {
                m_Name = value;
            }
        }
        ///<summary>
        ///Имя группы, которое выводится на форму.
        ///</summary>
        public string ReadableGroupName
        {
            get
            {
                return m_ReadableGroupName;
            }
            set
            {
                m_ReadableGroupName = value;
            }
        }
        ///<summary>
        ///Имя поля, которое выводится на форму.
        ///</summary>
        public string ReadableName
        {
            get
            {
                return m_ReadableName;
            }
            set
            {
                m_ReadableName = value;
            }
        }
        /// <summary>
        /// This group name is used unless the two-argument constructor supplies another.
        /// </summary>
        private string m_ReadableGroupName = "Пользовательское поле";
        private string m_Name = string.Empty;
        private string m_ReadableName = string.Empty;

        ///<summary>
        ///Конструктор.
        ///</summary>
        public CustomFieldSpecifier()
        {
        }
        ///<summary>
        ///Конструктор.
        ///</summary>
        ///<param name="name">Имя пользовательского поля.</param>
        public CustomFieldSpecifier(string name)
        {
            Name = name;
            ReadableName = name;
        }
        ///<summary>
        ///Конструктор.
        ///</summary>
        ///<param name="name">Имя пользовательского поля.</param>
        ///<param name="group">Имя группы.</param>
        public CustomFieldSpecifier(string name, string group) : this(name)
        {
            m_ReadableGroupName = group;
        }
        ///<summary>
        ///Создание контрола редактирования значения поля.
        ///</summary>
        ///<returns></returns>
        public Control CreateEditor()
        {
            return new TextBox();
        }
        ///<summary>
        ///Возвращает значение объекта.
        ///</summary>
        ///<param name="o">Объект</param>
        ///<returns></returns>
        public string GetValue(object o)
        {
            // An object without custom fields always shows an empty string.
            ICustomFields obj = o as ICustomFields;
            if (obj != null)
            {
                foreach (ICustomField ia in obj.CustomFields)
                {
                    if (ia != null)
                    {
                        // The first entry with this name and a non-empty value wins. Entries with
                        // an empty value are skipped, so a later duplicate with a value is shown
                        // instead.
                        if (ia.Name == m_Name &&
                            !string.IsNullOrEmpty(ia.Value))
                        {
                            return ia.Value;
                        }
                    }
                }
            }
            return string.Empty;
        }
        ///<summary>
        ///Устанавливает свойство объекта.
        ///</summary>
        ///<param name="o">Объект на этапе извлечения атрибута.</param>
        ///<param name="txt">Значение для записи в объект.</param>
        public void SetValue(object o, string txt)
        {
            ICustomFields obj = o as ICustomFields;
            if (obj != null)
            {
                // With an empty collection, the loop is skipped and a new field is appended below.
                if (obj.CustomFields.Count > 0)
                {
                    foreach (ICustomField ia in obj.CustomFields)
                    {
                        if (ia != null)
                        {
                            // Unlike GetValue, the first entry with this name is overwritten even
                            // when its value is empty. Later duplicates are left as they are.
                            if (ia.Name ==
                                m_Name)
                            {
                                // The stored value is trimmed. A null txt throws
                                // NullReferenceException here and on the add below.
                                ia.Value = txt.Trim();
                                return;
                            }
                        }
                    }
                }
                // This is reached only when no entry with this name exists, so a name is added at
                // most once per SetValue call.
                obj.CustomFields.Add(new CustomField(m_Name, txt.Trim()));
            }            
        }
    }
}
