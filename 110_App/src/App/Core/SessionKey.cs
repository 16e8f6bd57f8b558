/*
 * Value type pairing a Guid identifier with a text label.
 */
using System;

namespace App.Core
{
    public struct SessionKey
    {
        public Guid Identifier;
        public string Label;

        public SessionKey(Guid identifier, string label)
        {
            this.Identifier = identifier;
            this.Label = label;
        }
    }
}
