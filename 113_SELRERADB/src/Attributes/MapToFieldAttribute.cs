/*
 * Carries a column name for a member. DbCommands and ExpressionToSqlConverter read PropertyName to
 * match properties with table columns.
 */
using System;

#pragma warning disable SA1313
// ReSharper disable InconsistentNaming

namespace SELRERA.DB.Attributes
{
    [AttributeUsage(AttributeTargets.All, Inherited = true)]
    public class MapToFieldAttribute : Attribute
    {
        public readonly string PropertyName;

        public MapToFieldAttribute(string someFieldName)
        {
            PropertyName = someFieldName;
        }
    }
}
