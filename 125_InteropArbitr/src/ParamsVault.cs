/*
 * Shares one parameter store across the process. AddData inserts a new key or overwrites the value
 * of the first entry with that key, and ClearVault empties the store.
 */
using System;
using System.Linq;  

namespace Interop.Arbitr
{
    public sealed class ParamsVault : NamedParamList 
    {
        private static ParamsVault instance = null;
        
        public static ParamsVault Instance {
                // The constructor stores itself in instance, so the first read creates the store
                // and later reads return that same object.
                get { return instance ?? new ParamsVault(); }
        }
        
        private ParamsVault() {
                instance = this;
        }//end of Ctor
        
        public void AddData(string key, Object value) {
            if (this.All(e => e.Key != key))
            {
                Add(new NamedParam(key, value));
            }
            else
                this.First(e => e.Key == key).value = value;
        }//end of AddData
        
        public void ClearVault()
        {
            this.Clear();
        }
    }   //end of class ParamsVault
}
