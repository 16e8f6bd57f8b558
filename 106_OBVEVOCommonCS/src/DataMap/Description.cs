/*
 * Three attributes attach text to enum members, and their static helpers read that text back by
 * reflection. CodeAndDescriptionAttribute pairs a code with a description and maps between value,
 * code and description in each direction. CompareVariant holds a name, a description, a where
 * condition and a parameter-value format. Lookups by text scan fields or members in reflection
 * order and return the first match, or an empty string, null or -1 when nothing matches.
 */
using System;
using System.Reflection;
using System.Collections;

namespace OBVEVO.Common.CS.DataMap
{
	/// <summary>
	/// пример использования атрибута Description
	/// [Description("Моя Демонстрация")]
	/// OurEnum one = OurEnum.One;
	/// c1.Text = Description.GetDescription(one);
	/// </summary>
	[AttributeUsage(AttributeTargets.All)] 
	public class DescriptionAttribute : System.Attribute 
	{
		/// <summary>
		/// Read only by the Object overload of GetDescription; there is no public getter.
		/// </summary>
		private string _description;

		public DescriptionAttribute(string description)
		{
			this._description = description;
		}

		public static string GetDescription(Object ct)
		{
			// ct must be a value of an enum type, or Enum.GetName throws. A value with no named
			// member, such as a combined flags value, makes GetName return null and GetMember
			// throw. A call with an argument statically typed as an enum resolves to the
			// System.Enum overload below, so this overload is reached only through an object-typed
			// argument.
			MemberInfo[] m = ct.GetType().GetMember(Enum.GetName(ct.GetType(),ct));
			if(m.Length > 0)
			{
				Object[] arr_objs = m[0].GetCustomAttributes(typeof(DescriptionAttribute),true);
				if(arr_objs.Length > 0)
					return ((DescriptionAttribute)arr_objs[0])._description;
			}
			return string.Empty;
		}

        public static string GetDescription(System.Enum val)
        {
            // Reads System.ComponentModel.DescriptionAttribute, not this class, and falls back to
            // the member name: a member One without the attribute yields "One". For an unnamed
            // value ToString gives a number, GetField returns null and the chained call throws.
            System.ComponentModel.DescriptionAttribute[] attributes = (System.ComponentModel.DescriptionAttribute[])val.GetType().GetField(val.ToString()).GetCustomAttributes(typeof(System.ComponentModel.DescriptionAttribute), false);
            return attributes.Length > 0 ? attributes[0].Description : val.ToString();
        }

        public static System.Collections.IList GetDescriptions(Type t)
        {
            // Only fields that carry System.ComponentModel.DescriptionAttribute contribute, in the
            // order GetFields returns them.
            FieldInfo[] fi = t.GetFields();
            ArrayList descriptions = new ArrayList();
            foreach(FieldInfo info in fi)
            {
                System.ComponentModel.DescriptionAttribute[] attributes = (System.ComponentModel.DescriptionAttribute[]) 
                    info.GetCustomAttributes(typeof(System.ComponentModel.DescriptionAttribute),false);
                if(attributes.Length > 0)
                    descriptions.Add(attributes[0].Description);
            }
            return descriptions;
        }

        /// <summary>
        /// The value is read from the matching constant's own field, whatever the declaration
        /// order.
        /// </summary>
        public static object GetValueByDescription(Type t, string description)
        {
            // A match returns the constant as an object of the enum type; no match returns a boxed
            // int -1 instead.
            FieldInfo[] fi = t.GetFields();
            foreach (FieldInfo info in fi)
            {
                System.ComponentModel.DescriptionAttribute[] attributes = (System.ComponentModel.DescriptionAttribute[])
                    info.GetCustomAttributes(typeof(System.ComponentModel.DescriptionAttribute), false);
                if (attributes.Length > 0 && attributes[0].Description == description)
                    return info.GetValue(null);
            }
            return -1;
        }
	}

	[AttributeUsage(AttributeTargets.All)]
	public class CodeAndDescriptionAttribute : System.Attribute
	{
		private string _code;
		private string _description;

		public string Code
		{
			get{return _code;}
		}

		public string Description
		{
			get{return _description;}
		}

		public CodeAndDescriptionAttribute(string code, string description)
		{
			this._code = code;
			this._description = description;
		}

		public static string GetCode(Object ct)
		{
			// Same enum-value precondition as DescriptionAttribute.GetDescription(Object).
			MemberInfo[] m = ct.GetType().GetMember(Enum.GetName(ct.GetType(),ct));
			if(m.Length > 0)
			{
				Object[] arr_objs = m[0].GetCustomAttributes(typeof(CodeAndDescriptionAttribute),true);
				if(arr_objs.Length > 0)
					return ((CodeAndDescriptionAttribute)arr_objs[0])._code;
			}
			return string.Empty;
		}

		public static int GetValueByCode(Type t, string code)
		{
			FieldInfo[] fi = t.GetFields();
			foreach (FieldInfo info in fi)
			{
				// The (int) unboxing requires an enum whose underlying type is int. A -1 result
				// cannot be told apart from a member whose value is -1.
				CodeAndDescriptionAttribute[] attributes = (CodeAndDescriptionAttribute[]) 
					info.GetCustomAttributes(typeof(CodeAndDescriptionAttribute),false);
				if(attributes.Length > 0)
				{
					if(attributes[0].Code == code)
						return (int)info.GetValue(null);
				}
			}
			return -1;
		}

		public static int GetValueByDescription(Type t, string description)
		{
			FieldInfo[] fi = t.GetFields();
			foreach (FieldInfo info in fi)
			{
				CodeAndDescriptionAttribute[] attributes = (CodeAndDescriptionAttribute[]) 
					info.GetCustomAttributes(typeof(CodeAndDescriptionAttribute),false);
				if(attributes.Length > 0)
				{
					// Same matching and int rules as GetValueByCode, keyed on the description; the
					// comparison is ordinal and case-sensitive.
					if(attributes[0].Description == description)
						return (int)info.GetValue(null);
				}
			}
			return -1;
		}

		public static string GetDescription(Object ct)
		{
			MemberInfo[] m = ct.GetType().GetMember(Enum.GetName(ct.GetType(),ct));
			if(m.Length > 0)
			{
				Object[] arr_objs = m[0].GetCustomAttributes(typeof(CodeAndDescriptionAttribute),true);
				if(arr_objs.Length > 0)
					return ((CodeAndDescriptionAttribute)arr_objs[0])._description;
			}
			return string.Empty;
		}

		public static string GetDescriptionByCode(string code, Type typeEnum)
		{
			// GetMembers returns every public member, but only those carrying the attribute are
			// compared; the first code match wins.
			MemberInfo[] mrr = typeEnum.GetMembers();
			foreach(MemberInfo m in mrr)
			{
				Object[] attr = m.GetCustomAttributes(typeof(CodeAndDescriptionAttribute), true);
				if(attr.Length > 0)
				{
					if(((CodeAndDescriptionAttribute)attr[0])._code == code)
						return ((CodeAndDescriptionAttribute)attr[0])._description;
				}
			}
			return string.Empty;
		}

		public static string GetCodeByDescription(string description, Type typeEnum)
		{
			MemberInfo[] mrr = typeEnum.GetMembers();
			foreach(MemberInfo m in mrr)
			{
				Object[] attr = m.GetCustomAttributes(typeof(CodeAndDescriptionAttribute), true);
				if(attr.Length > 0)
				{
					if(((CodeAndDescriptionAttribute)attr[0])._description == description)
						return ((CodeAndDescriptionAttribute)attr[0])._code;
				}
			}
			return string.Empty;
		}

		/// <summary>
		/// Descriptions and codes are collected in GetMembers order, skipping members without the
		/// attribute.
		/// </summary>
		public static ArrayList GetDescriptions(Type typeEnum)
		{
			MemberInfo[] mrr = typeEnum.GetMembers();
            ArrayList descriptions = new ArrayList();
            foreach (MemberInfo m in mrr)
			{
				Object[] attr = m.GetCustomAttributes(typeof(CodeAndDescriptionAttribute), true);
				if(attr.Length > 0)
                    descriptions.Add(((CodeAndDescriptionAttribute)attr[0])._description);
			}
            return descriptions;
		}

		public static ArrayList GetCodes(Type typeEnum)
		{
			MemberInfo[] mrr = typeEnum.GetMembers();
            ArrayList codes = new ArrayList();
			foreach(MemberInfo m in mrr)
			{
				Object[] attr = m.GetCustomAttributes(typeof(CodeAndDescriptionAttribute), true);
				if(attr.Length > 0)
                    codes.Add(((CodeAndDescriptionAttribute)attr[0])._code);
			}
			return codes;
		}
	}

    /// <summary>
    /// Per-member comparison settings. The three-argument constructor leaves the parameter-value
    /// format null.
    /// </summary>
    [AttributeUsage(AttributeTargets.All)]
    public class CompareVariant : System.Attribute
    {
        private string _description;
        private string _name;
        private string _whereCondition;
        private string _formatParameterValue;

        public CompareVariant(string name, string description, string whereCondition, string formatParameterValue)
        {
            this._name = name;
            this._description = description;
            this._whereCondition = whereCondition;
            this._formatParameterValue = formatParameterValue;
        }

        public CompareVariant(string name, string description, string whereCondition)
        {
            this._name = name;
            this._description = description;
            this._whereCondition = whereCondition;
        }

        public static string GetName(Object cv)
        {
            MemberInfo[] m = cv.GetType().GetMember(Enum.GetName(cv.GetType(), cv));
            if (m.Length > 0)
            {
                Object[] arr_objs = m[0].GetCustomAttributes(typeof(CompareVariant), true);
                if (arr_objs.Length > 0)
                    return ((CompareVariant)arr_objs[0])._name;
            }
            return string.Empty;
        }

        public static string GetDescription(Object cv)
        {
            MemberInfo[] m = cv.GetType().GetMember(Enum.GetName(cv.GetType(), cv));
            if (m.Length > 0)
            {
                Object[] arr_objs = m[0].GetCustomAttributes(typeof(CompareVariant), true);
                if (arr_objs.Length > 0)
                    return ((CompareVariant)arr_objs[0])._description;
            }
            return string.Empty;
        }

        public static string GetWhereCondition(Object cv)
        {
            MemberInfo[] m = cv.GetType().GetMember(Enum.GetName(cv.GetType(), cv));
            if (m.Length > 0)
            {
                Object[] arr_objs = m[0].GetCustomAttributes(typeof(CompareVariant), true);
                if (arr_objs.Length > 0)
                    return ((CompareVariant)arr_objs[0])._whereCondition;
            }
            // Unlike GetName and GetDescription, a missing attribute yields null here rather than
            // an empty string.
            return null;
        }

        public static string GetFormatParameterValue(Object cv)
        {
            MemberInfo[] m = cv.GetType().GetMember(Enum.GetName(cv.GetType(), cv));
            if (m.Length > 0)
            {
                Object[] arr_objs = m[0].GetCustomAttributes(typeof(CompareVariant), true);
                if (arr_objs.Length > 0)
                    return ((CompareVariant)arr_objs[0])._formatParameterValue;
            }
            return null;
        }

    }
}
