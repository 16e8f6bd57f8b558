/*
 * Holds an id, a date and a current id as strings, all set together by the constructor and
 * replaceable later through plain properties.
 */
namespace OBVEVO.Domain.FA.App
{
    public class PreconstructModel
    {
        public PreconstructModel(string _id, string _date, string _currentID)
        {
            // Inside the constructor the parameter _id hides the field of the same name, so this
            // line stores the argument through the property.
            id = _id;
            date = _date;
            сurrentId = _currentID;
        }

        private string _id;
        private string _date;
        private string _сurrentId;
        public string id
        {
            get { return _id; }
            set { _id = value; }
        }
        public string date
        {
            get { return _date; }
            set { _date = value; }
        }
        public string сurrentId
        {
            get { return _сurrentId; }
            set { _сurrentId = value; }
        }
    }
}
