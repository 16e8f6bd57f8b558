using System;
using System.Xml.Serialization;

namespace valvinia.welrinix.test.bind
{
    public partial class Tested_over_gartaro_db : MarshalByRefObject, valvinia.mod.welrinix.bind_gartaro.IМетоды, valvinia.mod.bind_gartaro.IГенератор_документов, IDisposable
    {
    }
}
