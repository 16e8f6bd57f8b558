/*
 * Six string fields whose setters and getters do not share names. Name stores what Title returns;
 * Unit stores Label; Quantity stores Hint; Price stores what Name() returns; Total stores Key;
 * Notes stores Subtitle. ItemReport fills five fields through Name, Unit, Quantity, Price and
 * Total. It never calls Notes, so Subtitle stays null for its rows.
 */
using System;
using App.Access;

namespace App.Csv
{
	[System.Runtime.InteropServices.ComVisible(true)]
    public class ItemDetails : IFieldNames
    {
        private System.String a_timekeep_id;

        private System.String a_tabl_nr;

        private System.String a_fio;

        private System.String a_begin_dt;

        private System.String a_end_dt;

        private System.String a_dt_transf;

        public ItemDetails()
        {
        }

        [System.Runtime.CompilerServices.SpecialName]
        public System.String Title()
        {
            return this.a_timekeep_id;
        }

        /// <summary>
        /// Stores the value that Title returns, not the value of Name().
        /// </summary>
        [System.Runtime.CompilerServices.SpecialName]
        public void Name(System.String value)
        {
            this.a_timekeep_id = value;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public System.String Label()
        {
            return this.a_tabl_nr;
        }

        /// <summary>
        /// Stores the value that Label returns.
        /// </summary>
        [System.Runtime.CompilerServices.SpecialName]
        public void Unit(System.String a_tabl_nr)
        {
            this.a_tabl_nr = a_tabl_nr;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public System.String Hint()
        {
            return this.a_fio;
        }

        /// <summary>
        /// Stores the value that Hint returns.
        /// </summary>
        [System.Runtime.CompilerServices.SpecialName]
        public void Quantity(System.String a_fio)
        {
            this.a_fio = a_fio;
        }

        /// <summary>
        /// Returns the value set through Price, not through Name.
        /// </summary>
        [System.Runtime.CompilerServices.SpecialName]
        public System.String Name()
        {
            return this.a_begin_dt;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public void Price(System.String a_begin_dt)
        {
            this.a_begin_dt = a_begin_dt;
        }
        
        [System.Runtime.CompilerServices.SpecialName]
        public System.String Key()
        {
            return this.a_end_dt;
        }

        /// <summary>
        /// Stores the value that Key returns.
        /// </summary>
        [System.Runtime.CompilerServices.SpecialName]
        public void Total(System.String a_end_dt)
        {
            this.a_end_dt = a_end_dt;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public System.String Subtitle()
        {
            return this.a_dt_transf;
        }

        /// <summary>
        /// Stores the value that Subtitle returns; nothing shown calls it, so Subtitle is null
        /// unless something else does.
        /// </summary>
        [System.Runtime.CompilerServices.SpecialName]
        public void Notes(System.String a_dt_transf)
        {
            this.a_dt_transf = a_dt_transf;
        }
    }
}
