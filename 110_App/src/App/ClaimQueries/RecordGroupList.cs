/*
 * Wraps an array of RecordGroup behind a getter and a setter; it stays null until set.
 */
namespace App.ClaimQueries
{
    public class RecordGroupList
    {

        private RecordGroup[] groups;

        public RecordGroup[] Groups()
        {
            return groups;
        }

        public void Groups(RecordGroup[] value)
        {
            groups = value;
        }


    }
}
