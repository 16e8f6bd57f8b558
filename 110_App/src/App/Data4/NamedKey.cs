/*
 * Pairs a display string with a Guid; ToString returns the string, so anything formatting the
 * object as text shows that string while GetId gives back the Guid.
 */
using System;
using System.Runtime.InteropServices;

namespace App.Data4
{
    [ComVisible(true)]
    public class NamedKey
    {
        private string standardCreateDate;
        private System.Guid standardGuid;
        public NamedKey(string strcreateDate, System.Guid strGuid)
        {
            standardCreateDate = strcreateDate;
            standardGuid = strGuid;
        }
        public string GetName()
        {
            return standardCreateDate;
        }
        public Guid GetId()
        {
            return standardGuid;
        }
        public override string ToString()
        {
            return GetName();
        }
    }
}
