/*
 * Declares a serializable GUID column that also carries a TableReference, exposed by Reference()
 * for IHasReference. The reference is not passed to the GuidField base; the constructor keeps it
 * in its own field.
 */
using System;


using System.Data;

using System.Data.SqlClient;


using System.Runtime.Serialization;




namespace App.Criteria;



[global::System.Serializable]

public class ReferenceField : global::App.Builders.GuidField, global::App.Core2.IHasReference

    {

        private global::App.Core2.TableReference reference;

        public global::App.Core2.TableReference Reference()

        {

            return reference;

        }



        public ReferenceField(global::App.Schema.TableDefinition

        table,

        string name,

        global::App.Core2.TableReference tableReference,

        string displayColumn) : base(table, name)

        {

            // DisplayColumn is an inherited member; only table and name reach the base
            // constructor.
            DisplayColumn = displayColumn;

            reference = tableReference;

        }



        public override void GetObjectData(SerializationInfo info, StreamingContext context)

        {

            base.GetObjectData(info, context);



            // The reference goes in after the base data, under the key from
            // StringTable.ReferenceKey(); the protected constructor must read with that same key.
            info.AddValue(global::App.Resources.StringTable.ReferenceKey(), reference);

        }



        protected ReferenceField(SerializationInfo info, StreamingContext context) : base(info, context)

        {

            // The stored value is read back as the TableReference that
            // GetObjectData wrote under the same key.
            reference = (global::App.Core2.TableReference)info.GetValue(global::App.Resources.StringTable.ReferenceKey(), typeof(global::App.Core2.TableReference));

        }

    }
