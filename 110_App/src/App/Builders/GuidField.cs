/*
 * Declares a serializable SqlField fixed to SQL UniqueIdentifier with size 16, the byte length of
 * a GUID; the protected constructor rebuilds it during deserialization.
 */
using System;

using System.Data;



namespace App.Builders;



[global::System.Serializable]

public class GuidField : global::App.Schema.SqlField

    {

        public GuidField(global::App.Schema.TableDefinition

        table,

        string name) : base(table, name, global::System.Data.SqlDbType.UniqueIdentifier, 16)

        {

        }



        protected GuidField(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context) : base(info, context)

        {

        }

    }
