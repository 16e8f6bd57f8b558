/*
 * Indexes field specifications by their upper-cased name so that lookups ignore case; two fields
 * whose names differ only in case make Hashtable.Add throw.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Xml.Serialization;


namespace GALRIRIX.PrintEnvelope.CustomBlank
{
    public class FieldSpecificationUtil
    {
        public static Hashtable PrepareHash(IEnumerable fields)
        {
            Hashtable hashTable = new Hashtable();

            foreach (IFieldSpecification field in fields)
            {
                hashTable.Add(field.Name.ToUpper(), field);
            }
            return hashTable;           
        }
    }
}
