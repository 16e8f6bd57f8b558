/*
 * Holds plain data about a provider: a GUID id plus name, code, web address and phone number as
 * text. Each getter returns exactly what its matching setter last stored, with no checks, events
 * or defaults beyond null and Guid.Empty.
 */
using System;

namespace App.Data5
{
    public class ProviderRecord
    {
        public Guid ProviderId()
        {
            return this.providerId;
        }
        public void ProviderId(Guid value)
        {
            this.providerId = value;
        }
        public string Name()
        {
            return this.name;
        }
        public void Name(string value)
        {
            this.name = value;
        }
        public string Code()
        {
            return this.code;
        }
        public void Code(string value)
        {
            this.code = value;
        }
        public string Url()
        {
            return this.url;
        }
        public void Url(string value)
        {
            this.url = value;
        }
        public string Phone()
        {
            return this.phone;
        }
        public void Phone(string value)
        {
            this.phone = value;
        }

        private Guid providerId;

        private string name;

        private string code;

        private string url;

        private string phone;
    }
}
