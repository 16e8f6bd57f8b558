using System;
using System.Collections.Generic;
using GALRIRIX.Merger;
using System.Windows.Forms;
using OBVEVO.Common.CS;
using System.Reflection;
using System.Collections;

namespace GALRIRIX.Economic.Subjects.Merger
{
    ///<summary>
    ///Все основные свойства дерева - их имя, индекс и значение по умолчанию.
    ///</summary>
    public class TreeChild : ITreeChild
    {
        private string m_Name;
        private int? m_Index;
        private object m_IsNull;
        private bool m_Nullable;
        ///<summary>
        ///Имя элемента.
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
        ///Индекс элемента.
        ///</summary>
        public int? Index
        {
            get
            {
                return m_Index;
            }
            private set
            {
                m_Index = value;
            }
        }
        ///<summary>
        ///Значение, которое подставляется, если элемент пуст.
        ///</summary>
        public object IsNull
        {
            get
            {
                return m_IsNull;
            }
            private set
            {
                m_IsNull = value;
            }
        }
        ///<summary>
        /// Может ли быть элемент пустым.
        ///</summary>
        public bool Nullable
        {
            get { return m_Nullable; }
            private set { m_Nullable = value; }
        }
        ///<summary>
        ///Конструктор.
        ///</summary>
        ///<param name="name">Имя элемента.</param>
        ///<param name="index">Индекс элемента.</param>        
        ///<param name="isNull">Значение для пустого элемента.</param>
        public TreeChild(string name, int? index, object isNull, bool nullable)
        {
            Name = name;
            Index = index;
            IsNull = isNull;
            Nullable = nullable;
        }
    }

    ///<summary>
    ///Класс ограничения полей
    ///</summary>
    public class FormatTextBox : IFormatTextBox
    {
        private int? m_Length;
        private bool? m_ReadOnly;
        private ValidateControl m_ValidateFunc;
        /// <summary>
        /// This is static, so one validation context is shared by every FormatTextBox and every
        /// SubTypeFieldSpecifier in the process.
        /// </summary>
        private static ValidationContext m_ValidationContext;
        ///<summary>
        ///Длина.
        ///</summary>
        public int? Length
        {
            get 
            {
                return m_Length; 
            }
            private set
            {
                m_Length = value;
            }
        }
        ///<summary>
        ///Только для чтения.
        ///</summary>
        public bool? ReadOnly
        {
            get
            {
                return m_ReadOnly;
            }
            private set
            {
                m_ReadOnly = value;
            }
        }
        ///<summary>
        ///Ссылка на функцию валидации.
        ///</summary>
        public ValidateControl ValidateFunc
        {
            get
            {
                return m_ValidateFunc;
            }
            private set
            {
                m_ValidateFunc = value;
            }
        }
        ///<summary>
        ///Объект, в котором хранятся список ошибок.
        ///</summary>
        public static ValidationContext ValidationContextInstance
        { 
            // The context is created on first access. After that, the same instance is returned to
            // all callers.
            get 
            {
                if (m_ValidationContext == null)
                {
                    m_ValidationContext = new ValidationContext();
                }
                return m_ValidationContext;
            }
        }
        ///<summary>
        ///Конструктор.
        ///</summary>
        public FormatTextBox(int? Length, bool? ReadOnly, ValidateControl validateFunc)
        {
            // A null Length or ReadOnly means no restriction: CreateEditor leaves MaxLength and
            // ReadOnly at the TextBox defaults.
            this.Length = Length;
            this.ReadOnly = ReadOnly;
            this.ValidateFunc = validateFunc;
        }
    }
    ///<summary>
    ///Класс определяет поведение поля, значение которого находится
    ///по цепочке вложенных свойств объекта.
    ///</summary>
    public class SubTypeFieldSpecifier : IFieldSpecifier
    {
        private string m_ReadableGroupName;
        private string m_ReadableName;
        //проход по дереву
        private ITreeChild[] m_Tree;
        //ограничения формы
        private IFormatTextBox m_Format;
        /// <summary>
        /// This holds the same shared instance as FormatTextBox.ValidationContextInstance, not a
        /// private copy.
        /// </summary>
        private ValidationContext m_ValidationContext;
        #region IFieldSpecifier Members
        ///<summary>
        ///Имя.
        ///</summary>
        public string Name
        {
            get 
            {
                return string.Empty;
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
        ///Конструктор.
        ///</summary>
        ///<param name="rgn">Имя группы, которое выводится на форму.</param>
        ///<param name="rn">Имя поля, которое выводится на форму.</param>
        ///<param name="tree">Поля, на которые нужно перейти.</param>
        ///<param name="format">Ограничения</param>
        public SubTypeFieldSpecifier(string rgn, string rn, ITreeChild[] tree, IFormatTextBox format)
        {
            ReadableGroupName = rgn;
            ReadableName = rn;
            m_Tree = tree;
            m_Format = format;
            
            // Initialize is called on the shared context each time a specifier is built. Building
            // the static field tables therefore initialises it once per specifier.
            m_ValidationContext = FormatTextBox.ValidationContextInstance;
            m_ValidationContext.Initialize();
        }
        ///<summary>
        ///Редактируется в таблице (DataGridView).
        ///</summary>
        public bool CanBeEditedInPlace
        {
            get { return false; }
        }
        ///<summary>
        ///Создание контрола редактирования значения поля.
        ///</summary>
        ///<returns></returns>
        public Control CreateEditor()
        {
            TextBox tb = new TextBox();
            if (m_Format != null)
            {
                if (m_Format.ReadOnly != null)
                {
                    tb.ReadOnly = (bool)m_Format.ReadOnly;
                }
                if (m_Format.Length != null)
                {
                    // MaxLength limits only what the user types. Text assigned in code can still
                    // be longer, and tb_HandleCreated covers that case.
                    tb.MaxLength = (int)m_Format.Length;
                }
            }
            // Truncation waits for HandleCreated because the value is typically assigned after
            // CreateEditor returns. Example: with Length 3, "12345" becomes "123" once the control
            // is shown.
            tb.HandleCreated += new EventHandler(tb_HandleCreated);
            tb.TextChanged += new EventHandler(tb_TextChanged);
            return tb;
        }

        void tb_TextChanged(object sender, EventArgs e)
        {
            // StartValidation runs on every keystroke, even when no validation function is set.
            m_ValidationContext.StartValidation();
            if (m_Format != null)
            {
                if (m_Format.ValidateFunc != null)
                    m_Format.ValidateFunc((Control)sender);
            }
        }

        void tb_HandleCreated(object sender, EventArgs e)
        {
            if (m_Format != null)
            {
                TextBox tb = (TextBox)sender;
                if (m_Format.Length != null)
                {
                    // Here int.Length is compared with int?. When Length has a value, this is an
                    // ordinary comparison.
                    if (tb.Text.Length > m_Format.Length)
                    {
                        tb.Text = tb.Text.Substring(0, (int)m_Format.Length);
                    }
                }
            }
        }

        ///<summary>
        ///Возвращает объект, ассоциированный с текущим элементом дерева.
        ///</summary>
        ///<param name="o">Объект</param>
        ///<param name="tree">Описывает точку на которой мы остановились.</param>
        ///<returns></returns>
        public object GetObject(object o, ITreeChild tree)
        {
            // A null parent yields null, so a broken chain ends with an empty value rather than an
            // exception.
            if (o == null)
                return null;
            Type t = o.GetType();
            // The property named in the node must exist on the runtime type; otherwise GetProperty
            // returns null and this line throws.
            object info = t.GetProperty(tree.Name).GetValue(o, null);
            object obj = null;
            if (tree.Index != null)
            {
                // An empty list is padded with Index + 1 copies of IsNull so the index is valid.
                // Example: Index 2 adds three entries. A non-empty list that is too short is not
                // padded.
                if ((info as IList).Count == 0)
                {
                    for (int i = 0; i < tree.Index.Value + 1; i++)
                    {
                        (info as IList).Add(CopyPlaceholder(tree.IsNull));
                    }
                }
                obj = (info as IList)[(int)tree.Index];
            }
            else
                obj = info;

            // A missing value is replaced by a copy of IsNull and written back to the parent (or to
            // the list element), so the next read and a later SetValue see a real object.
            if (obj == null)
            {
                if (tree.Index != null)
                {
                    (info as IList)[(int)tree.Index] = CopyPlaceholder(tree.IsNull);
                    obj = (info as IList)[(int)tree.Index];
                }
                else
                {
                    t.GetProperty(tree.Name).SetValue(o, CopyPlaceholder(tree.IsNull), null);
                    obj = t.GetProperty(tree.Name).GetValue(o, null);
                }
            }
            return obj;
        }

        private static object CopyPlaceholder(object value)
        {
            if (value == null || value is string || value.GetType().IsValueType)
                return value;
            return typeof(object).GetMethod("MemberwiseClone",
                BindingFlags.Instance | BindingFlags.NonPublic).Invoke(value, null);
        }

        ///<summary>
        ///Возвращает значение объекта.
        ///</summary>
        ///<param name="o">Объект</param>
        ///<returns></returns>
        public string GetValue(object o)
        {
            // m_Tree must hold at least one node. An empty array throws IndexOutOfRangeException
            // here.
            object obj = GetObject(o, m_Tree[0]);
            for (int i = 1; i < m_Tree.Length; i++)
            {
                obj = GetObject(obj, m_Tree[i]);
            }
            if (obj != null)
            {
                // The displayed value is cut to Length. For example, with Length 11, a
                // 14-character value shows its first 11 characters.
                if (m_Format == null || m_Format.Length == null || obj.ToString().Length <= m_Format.Length)
                    return obj.ToString();
                else
                    return obj.ToString().Substring(0, (int)m_Format.Length);
            }
            return string.Empty;
        }
        ///<summary>
        ///Является ли поле ключевым для объекта.
        ///</summary>
        public bool IsKeyField
        {
            get { return false; }
        }

        /// <summary>
        /// Only DateTime, int, float, double and string are converted, using the current culture.
        /// Any other type gives null, which is then written into the property.
        /// </summary>
        object ParseString(Type t, string txt)
        {
            if (t == typeof(DateTime))
                return DateTime.Parse(txt);
            if (t == typeof(int))
                return int.Parse(txt);
            if (t == typeof(float))
                return float.Parse(txt);
            if (t == typeof(double))
                return double.Parse(txt);
            if (t == typeof(string))
                return txt;
            return null;
        }
        ///<summary>
        ///Устанавливает свойство объекта.
        ///</summary>
        ///<param name="o">Объект на этапе извлечения атрибута.</param>
        ///<param name="txt">Значение для записи в объект.</param>
        public void SetValue(object o, string txt)
        {
            // The first node is resolved through GetObject, so missing intermediate objects are
            // created on the way down.
            object main_obj = GetObject(o, m_Tree[0]);
            int i = 0;
            if (m_Tree.Length > 1)
            {
                i = 1;
                // The loop stops one node short, so main_obj ends as the parent of the last node
                // and i points at that last node.
                for (; i < m_Tree.Length - 1; i++)
                {
                    main_obj = GetObject(main_obj, m_Tree[i]);
                }
                if (main_obj != null)
                {
                    // For a Nullable node, the text is parsed into the type of the current value.
                    // If that value is null, IsNull supplies the type.
                    if (m_Tree[i].Index != null)
                    {
                        object item = GetObject(main_obj, m_Tree[i]);
                        (main_obj.GetType().GetProperty(m_Tree[i].Name).GetValue(main_obj, null) as IList)[(int)m_Tree[i].Index] =
                            m_Tree[i].Nullable ? ParseString(item.GetType(), txt) : txt;
                    }
                    else if (m_Tree[i].Nullable) 
                    {
                        main_obj.GetType().GetProperty(m_Tree[i].Name).SetValue(main_obj, 
                            ParseString((main_obj.GetType().GetProperty(m_Tree[i].Name).GetValue(main_obj,
                            null) ?? m_Tree[i].IsNull).GetType(), txt), null);
                    }
                    else 
                    {
                        // A node that is not Nullable receives the raw text, so its property must
                        // accept a string.
                        main_obj.GetType().GetProperty(m_Tree[i].Name).SetValue(main_obj, txt, null);
                    }
                }
            }
            else
            {
                // With a single node, i is still 0. The value is read directly from o without
                // GetObject.
                object obj = o.GetType().GetProperty(m_Tree[i].Name).GetValue(o, null);
                // If the property is currently null, IsNull supplies the type to parse into, so
                // IsNull must be non-null.
                if (obj == null)
                    obj = m_Tree[0].IsNull;
                o.GetType().GetProperty(m_Tree[0].Name).SetValue(o, ParseString(obj.GetType(), txt), null);
            }
        }
        #endregion
    }
}
