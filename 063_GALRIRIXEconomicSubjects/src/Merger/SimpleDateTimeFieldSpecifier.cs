using System;
using GALRIRIX.Merger;
using System.Windows.Forms;
using System.Reflection;

namespace GALRIRIX.Economic.Subjects.Merger
{
    ///<summary>
    ///Класс определяет поведение однотипного контрола - над датой и временем,
    ///которые находятся в одном TextBox'e.
    ///</summary>
    public class SimpleDateTimeFieldSpecifier : IFieldSpecifier
    {
        private string m_ReadableGroupName;
        private string m_ReadableName;
        private string m_Name;
        #region IFieldSpecifier Members
        ///<summary>
        ///Имя группы, которое выводится на форму.
        ///</summary>
        public string ReadableGroupName
        {
            get
            {
                return m_ReadableGroupName;
            }
            private set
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
            private set
            {
                m_ReadableName = value;
            }
        }
        ///<summary>
        ///Имя свойства.
        ///</summary>
        public string Name
        {
            get
            {
                return m_Name;
            }
            private set
            {
                m_Name = value;
            }
        }
        ///<summary>
        ///Конструктор.
        ///</summary>
        ///<param name="rgn">Имя группы, которое выводится на форму.</param>
        ///<param name="rn">Имя поля, которое выводится на форму.</param>
        ///<param name="n">Имя свойства.</param>
        public SimpleDateTimeFieldSpecifier(string rgn, string rn, string n)
        {
            ReadableGroupName = rgn;
            ReadableName = rn;
            Name = n;
        }
        ///<summary>
        ///Редактируется в таблице (DataGridView).
        ///</summary>
        public bool CanBeEditedInPlace
        {
            // Unlike SubTypeFieldSpecifier, this field is edited in the grid cell itself.
            get { return true; }
        }
        ///<summary>
        ///Создание контрола редактирования значения поля.
        ///</summary>
        ///<returns></returns>
        public Control CreateEditor()
        {
            return new TextBox();
        }

        /// <summary>
        /// Возвращает строковое значение свойства или поля объекта.
        /// </summary>
        /// <param name="o"></param>
        /// <returns></returns>
        public string GetValue(object o)
        {
            // A property with this name is preferred; the public field is used only when no
            // property exists. If neither exists, GetField returns null and the call throws.
            Type t = o.GetType();
            PropertyInfo pi = t.GetProperty(Name);
            // A null member value throws NullReferenceException from ToString. So this specifier
            // expects the member always to hold a value.
            if (pi != null)
                return pi.GetValue(o, null).ToString();
            return t.GetField(Name).GetValue(o).ToString();
            
        }
        ///<summary>
        ///Является ли поле ключевым для объекта.
        ///</summary>
        public bool IsKeyField
        {
            // Date fields never take part in matching records as keys.
            get { return false; }
        }

        /// <summary>
        /// Пытается преобразовать строку в DateTime и записать полученное значение в поле,
        /// </summary>
        public void SetValue(object o, string txt)
        {
            // DateTime.Parse uses the current culture. Empty or badly formed text throws
            // FormatException, and nothing is written.
            Type t = o.GetType();
            PropertyInfo pi = t.GetProperty(Name);
            if (pi != null)
                pi.SetValue(o, DateTime.Parse(txt), null);
            else
                t.GetField(Name).SetValue(o, DateTime.Parse(txt));
        }
        #endregion
    }

}
