/*
 * Attribute that attaches one display name to an enum field, plus GetName, which reads that name
 * from a ManagerRole by reflection.
 */
using System;
using System.Reflection;

namespace App.Calendar2
{
    [AttributeUsage(AttributeTargets.Field, AllowMultiple = false)]
    public class EnumNameAttribute : Attribute
    {
        public string Value
        {
            get { return this.value; }
        }

        public EnumNameAttribute(string value)
        {
            this.value = value;
        }

        private readonly string value;
    }

    public static class EnumNameExtensions
    {
        public static string GetName(this ManagerRole role)
        {
            // An undefined value such as (ManagerRole)99 has no matching field, so GetField
            // returns null and the result is "99".
            return role.GetType().GetField(role.ToString())?.GetCustomAttribute<EnumNameAttribute>()?.Value ?? role.ToString();
        }
    }
}
