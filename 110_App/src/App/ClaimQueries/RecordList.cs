/*
 * Wraps an array of Record behind a getter and a setter; it stays null until set.
 */
namespace App.ClaimQueries
{
    public class RecordList
    {

        private Record[] items;

        public Record[] Items()
        {
            return items;
        }

        public void Items(Record[] value)
        {
            items = value;
        }


    }
}
