/*
 * Names the table that a model class maps to. DbCommands finds it on the class or on a base class
 * for every statement it builds.
 */
using System;

#pragma warning disable SA1313
// ReSharper disable InconsistentNaming

namespace SELRERA.DB.Attributes
{
    [AttributeUsage(AttributeTargets.Class, Inherited = true)]
    public class MapToTableAttribute : Attribute
    {
        public readonly string TableName;

        public MapToTableAttribute(string someTableName)
        {
            TableName = someTableName;
        }
    }
}
