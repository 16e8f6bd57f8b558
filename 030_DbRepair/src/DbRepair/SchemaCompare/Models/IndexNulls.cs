/*
 * Flags enum for index null handling, whose nonzero values combine bitwise.
 */
using System;
using System.Data.OleDb;
using DbRepair;
using App.Http;


namespace DbRepair.SchemaCompare.Models {
	[Flags]
	public enum IndexNulls {
		/// <summary>
		/// Being zero, this value means no other flag is set.
		/// </summary>
		IndexNullsAllow = 0,
		IndexNullDisallow = 1,
		IndexNullIgnore = 2,
		IndexNullIgnoreAny = 4
	}
}
