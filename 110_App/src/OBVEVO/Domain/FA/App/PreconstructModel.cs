/*
 * Holds three strings, an id, a date and a current id, all set together by its one constructor.
 */
namespace OBVEVO.Domain.FA.App
{
    public class PreconstructModel
    {
        public string id {  get; set; }
        public string date {  get; set; }
        public string сurrentId { get; set; }

        public PreconstructModel(string _id, string _date, string _currentID)
        {
            id = _id;
            date = _date;
            сurrentId = _currentID;
        }
    }
}
