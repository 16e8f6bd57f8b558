/*
 * Builds one string from a fixed prefix followed by named entries. AddEntry registers an entry, or
 * replaces one with the same name and clears its value, and returns the builder so calls can be
 * chained. SetValue fills values, and Render appends each entry in the dictionary's enumeration
 * order.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace App.EstateExport {
    internal class FormatBuilder {
        protected Dictionary<string, FormatEntry> entries = new Dictionary<string, FormatEntry>();
        string prefix = null;

        public FormatBuilder(string prefix) {
            this.prefix = prefix;
        }

        public virtual FormatBuilder AddEntry(string name, string format) {
            var entry = new FormatEntry {
                Name = name,
                Format = format,
                Value = string.Empty
            };

            if (entries.ContainsKey(name))
                this.entries[name] = entry;
            else
                this.entries.Add(name, entry);

            return this;
        }

        /// <summary>
        /// An empty or null value throws InvalidOperationException when throwOnEmpty is true.
        /// Otherwise it goes through "{0}" and adds nothing, so that entry's own format text is
        /// skipped too.
        /// </summary>
        public virtual string Render(bool throwOnEmpty = true) {
            var sb = new StringBuilder();

            sb.Append(this.prefix);
            foreach (var item in this.entries.Values) {
                var val = item.Value;
                var ss = !string.IsNullOrEmpty(val) ? item.Format : "{0}";
                if (throwOnEmpty && string.IsNullOrEmpty(val))
                    throw new InvalidOperationException();

                sb.AppendFormat(ss, item.Value);
            }

            return sb.ToString();
        }

        /// <summary>
        /// Matches by suffix rather than equality, so name "Estate.Price" sets key "Price". The
        /// first matching key in enumeration order wins, and a name that matches no key is ignored.
        /// </summary>
        public virtual void SetValue(string name, string value) {
            var key = this.entries.Keys.FirstOrDefault(
                x => name.EndsWith(x)
            );

            if (key != null)
                this.entries[key].Value = value;
        }

        internal class FormatEntry {
            public string Name { get; set; }
            public string Format { get; set; }
            public string Value { get; set; }
        }
    }
}
