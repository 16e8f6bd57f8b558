/*
 * Adds a named entry to a target's list, at most once per name.
 */
using System;
using App.Import2;
using App.Formats2;

namespace App.Calendar.Services
{
	public class ValueListField : global::App.Formats2.DefaultFieldParser
	{
		public ValueListField()
		{
		}

		/// <summary>
		/// Assigns Text directly after the base call. Apply uses Text both as the duplicate test
		/// and as the name of the entry it adds.
		/// </summary>
		public ValueListField(string text) : base(text)
		{
			this.Text = text;
		}

		public static ValueListField Instance = new ValueListField();

        /// <summary>
        /// Targets that are not IListProvider are ignored. If any existing entry's DisplayText
        /// equals Text, nothing is added, so repeated calls keep one entry per name. Otherwise a
        /// NamedField pairing Text with the trimmed input is appended.
        /// </summary>
        public override void Apply(string txt, global::App.Import2.ITypeProvider target)
        {
            var info = target as global::App.Import2.IListProvider;
            if (info != null)
            {
                foreach (var norm in info.GetProcessedCount())
                {
                    if (((global::App.Import2.IDisplayTextProvider)norm).DisplayText() == Text)
                    {
                        return;
                    }
                }
                info.GetProcessedCount().Add(new global::App.Formats2.NamedField(Text, txt.Trim()));
            }
        }
	}
}
