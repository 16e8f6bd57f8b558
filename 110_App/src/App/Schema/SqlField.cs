/*
 * Declares a serializable FieldBase subtype with pass-through constructors, plus FindInstance,
 * which returns the first SqlField in a sequence.
 */
using System;

using System.Collections;

using System.Collections.Generic;

using System.Data;

using System.Data.SqlClient;


using System.Runtime.Serialization;




namespace App.Schema;



[global::System.Serializable]

public class SqlField : global::App.Core2.FieldBase

    {

        public SqlField(TableDefinition

        table,

        string name,

        SqlDbType dbType,

        int size) : base(table, name, dbType, size)

        {

        }



        public static SqlField FindInstance(IEnumerable fields)

        {

            var fieldType = typeof(SqlField);



            // The foreach casts each element to FieldBase, so an element of another type throws
            // InvalidCastException.
            foreach (global::App.Core2.FieldBase field in fields)

            {

                var actualType = field.GetType();

                // Matches SqlField itself or any subclass such as GuidField; a PlainField derives
                // only from FieldBase and is skipped.
                if (actualType.IsSubclassOf(fieldType) || fieldType == actualType)

                {

                    return (SqlField)field;

                }

            }



            // Null when nothing matches, including for an empty sequence.
            return null;

        }



        protected SqlField(SerializationInfo info, StreamingContext context) : base(info, context)

        {



        }

    }
