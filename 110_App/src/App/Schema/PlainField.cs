/*
 * Declares a serializable FieldBase subtype with no behavior of its own. Its constructors forward
 * table, name, SQL type and size, or serialization data, to FieldBase, and GetObjectData just
 * calls the base version.
 */
using System;

using System.Data;

using System.Data.SqlClient;

using System.Runtime.Serialization;



namespace App.Schema;



[global::System.Serializable]

public class PlainField : global::App.Core2.FieldBase

    {

        public PlainField(TableDefinition

        table,

        string name,

        SqlDbType dbType,

        int size) : base(table, name, dbType, size)

        {

        }



        public override void GetObjectData(SerializationInfo info, StreamingContext context)

        {

            base.GetObjectData(info, context);

        }



        protected PlainField(SerializationInfo info, StreamingContext context) : base(info, context)

        {

        }

    }
