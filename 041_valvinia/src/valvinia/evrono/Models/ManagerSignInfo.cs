/*
 * [Serializable] lets runtime serializers handle this class.
 */
using System;

namespace valvinia.evrono.Models
{
    [Serializable()]
    public class ManagerSignInfo
    {
        public string inn { get; set; }
        public string name { get; set; }
    }
}
