/*
 * Marks the key property that model-based Update and Delete put in their WHERE clause.
 */
using System;

// ReSharper disable InconsistentNaming

namespace SELRERA.DB.Attributes {
    [AttributeUsage(AttributeTargets.Property | AttributeTargets.Field, Inherited = true)]
    public class TableKeyAttribute : Attribute {
        public TableKeyAttribute() { }
    }
}
