/*
 * Holds one group: title, subtitle, amount and note, plus a kind of type DerivedRecord and a
 * status of type Note, each read and written through a pair of same-named methods. No value is
 * checked or derived from another, and unset fields keep their defaults.
 */
namespace App.ClaimQueries
{
    public class RecordGroup
    {

        private string title;

        public string Title()
        {
            return title;
        }

        public void Title(string value)
        {
            title = value;
        }


        private string subtitle;

        public string Subtitle()
        {
            return subtitle;
        }

        public void Subtitle(string value)
        {
            subtitle = value;
        }


        private decimal amount;

        public decimal Amount()
        {
            return amount;
        }

        public void Amount(decimal value)
        {
            amount = value;
        }


        private string note;

        public string Note()
        {
            return note;
        }

        public void Note(string value)
        {
            note = value;
        }


        private global::App.Records.DerivedRecord kind;

        public global::App.Records.DerivedRecord Kind()
        {
            return kind;
        }

        public void Kind(global::App.Records.DerivedRecord value)
        {
            kind = value;
        }


        private global::App.Records.Note status;

        public global::App.Records.Note Status()
        {
            return status;
        }

        public void Status(global::App.Records.Note value)
        {
            status = value;
        }


    }
}
