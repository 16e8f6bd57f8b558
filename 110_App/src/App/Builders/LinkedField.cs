/*
 * Declares a serializable LinkedColumnBinding that adds nothing: the public constructor hands
 * table, name, table reference and display column to the base, and the protected one restores it
 * from serialization data.
 */
using System;

using System.Data.SqlTypes;



namespace App.Builders;



[global::System.Serializable]

public class LinkedField : global::App.Schema.LinkedColumnBinding

    {

        public LinkedField(global::App.Schema.TableDefinition

        table,

        string name,

        global::App.Core2.TableReference tableReference,

        string displayColumn) : base(table, name, tableReference, displayColumn)

        {

        }

        protected LinkedField(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context) : base(info, context)

        {

        }

    }
