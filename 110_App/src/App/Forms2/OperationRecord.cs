/*
 * Holds one operation line: an id and code, a description, reference and note, and debit and
 * credit amounts, each reached through a Get/Set method pair that stores or returns the field
 * without checks.
 */
using Newtonsoft.Json;
using OBVEVO.Domain.Converters.JsonConverters;
using System.Web;
using System.Xml.Serialization;

namespace App.Forms2
{
    public class OperationRecord
    {
        private int id;

        private int code;

        private string description;

        /// <summary>
        /// Amounts are double, so they are binary approximations; for example 0.1 is not stored
        /// exactly, and sums over many entries can drift slightly.
        /// </summary>
        private double debit;

        private double credit;

        private string reference;

        private string note;

        /// <summary>
        /// There are no public properties or fields, so default Newtonsoft.Json and XmlSerializer
        /// settings write none of this state; it moves only through these methods.
        /// </summary>
        public int GetId()
        {
            return this.id;
        }

        public void SetId(int value)
        {
            this.id = value;
        }

        public int GetCode()
        {
            return this.code;
        }

        public void SetCode(int value)
        {
            this.code = value;
        }

        public string GetDescription()
        {
            return this.description;
        }

        public void SetDescription(string value)
        {
            this.description = value;
        }

        public double GetDebit()
        {
            return this.debit;
        }

        public void SetDebit(double value)
        {
            debit = value;
        }

        public double GetCredit()
        {
            return this.credit;
        }

        public void SetCredit(double value)
        {
            this.credit = value;
        }

        public string GetReference()
        {
            return this.reference;
        }

        public void SetReference(string value)
        {
            this.reference = value;
        }

        public string GetNote()
        {
            return this.note;
        }

        public void SetNote(string value)
        {
            this.note = value;
        }

    }
}
