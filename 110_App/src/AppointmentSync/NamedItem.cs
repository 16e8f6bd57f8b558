/*
 * Read-only pair of a group id and name that ItemIndex.Items builds from each group row, with both
 * values fixed by the constructor.
 */
using System;
using System.Runtime.InteropServices;
namespace AppointmentSync
{
    [ComVisible(true)]
    public class NamedItem
    {
        private Guid _id;
        private string _name;

        public Guid Id
        {
            get
            {
                return _id;
            }
        }
        public string Name
        {
            get { return _name; }
        }

        public NamedItem(Guid id, string name)
        {
            _id = id;
            _name = name;
        }
    }
}
