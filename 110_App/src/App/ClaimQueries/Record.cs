/*
 * Holds one record: label, quantity, code, price and total, each read and written through a pair
 * of same-named methods. No value is checked or derived, so Total is not computed from Price and
 * Quantity, and unset fields stay null or zero.
 */
namespace App.ClaimQueries
{
    public class Record
    {

        private string label;

        public string Label()
        {
            return label;
        }

        public void Label(string value)
        {
            label = value;
        }


        private int quantity;

        public int Quantity()
        {
            return quantity;
        }

        public void Quantity(int value)
        {
            quantity = value;
        }


        private string code;

        public string Code()
        {
            return code;
        }

        public void Code(string value)
        {
            code = value;
        }


        private decimal price;

        public decimal Price()
        {
            return price;
        }

        public void Price(decimal value)
        {
            price = value;
        }


        private decimal total;

        public decimal Total()
        {
            return total;
        }

        public void Total(decimal value)
        {
            total = value;
        }


    }
}
