/*
 * An ICatalogEntry holding three strings and an IFieldNames details object. Number stores what
 * GetName returns, and Details stores what GetOwner returns. Description and Customer each have a
 * matching getter and setter. ItemReport builds one per group row and reads Customer and
 * GetOwner().Title() to form the row label.
 */
using System;
using App.Access;

namespace App.Csv
{
	[System.Runtime.InteropServices.ComVisible(true)]
    public class ReportHeader : ICatalogEntry
    {
        private System.String a_timekeep_id;

        private System.String a_tabl_nr;

        private System.String a_fio;

        private IFieldNames a_post;

        public ReportHeader()
        {
        }

        [System.Runtime.CompilerServices.SpecialName]
        public System.String GetName()
        {
            return this.a_timekeep_id;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public void Number(System.String value)
        {
            this.a_timekeep_id = value;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public System.String Description()
        {
            return this.a_tabl_nr;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public void Description(System.String a_tabl_nr)
        {
            this.a_tabl_nr = a_tabl_nr;
        }
        
        [System.Runtime.CompilerServices.SpecialName]
        public System.String Customer()
        {
            return this.a_fio;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public void Customer(System.String a_fio)
        {
            this.a_fio = a_fio;
        }
        
        /// <summary>
        /// Returns null until Details is called, so Title() on the result throws until then;
        /// ItemReport calls Details first.
        /// </summary>
        [System.Runtime.CompilerServices.SpecialName]
        public IFieldNames GetOwner()
        {
            return this.a_post;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public void Details(IFieldNames value)
        {
            this.a_post = value;
        }
    }
}
