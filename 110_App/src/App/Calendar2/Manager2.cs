/*
 * Plain holder of a manager's name, rank, position, phone and email; nothing is validated.
 */
namespace App.Calendar2
{
    public class Manager2
    {
        public Manager2()
        {
        }

        public string FullName;

        public int Rank;

        public string Position;

        public string Phone;

        public string Email;
    }
}
