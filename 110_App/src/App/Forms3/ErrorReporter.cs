/*
 * Selection handler that asks a TextTransformer for messages about a record and folds them into
 * one text, which it adds to a caller-owned error list.
 */
namespace App.Forms3
{
	public class ErrorReporter : global::App.Import2.ISelectionHandler
	{
		
		
		public TextTransformer formatter;
		
		
		public ErrorReporter(TextTransformer transformer)
		{
			this.formatter = transformer;
		}
		
		
		/// <summary>
		/// errors may be null on entry; it is created only when the transformer returns a non-null
		/// message list.
		/// </summary>
		public void Report(global::App.Import2.ITypeProvider record, ref System.Collections.ArrayList errors)
		{
			System.Collections.ArrayList	messages = null;
			this.formatter.ApplyRecord(((global::App.Forms3.IEditableRecord)(record)), ref messages);
			if(messages != null)
			{
				if(errors == null)
				{
					errors = new System.Collections.ArrayList();
				}
				System.Text.StringBuilder	text = new System.Text.StringBuilder();
				// A single message goes through one format template. Two messages, e.g. [a, b],
				// become the opening text, then a wrapped in nz() on both sides, the separator, b
				// wrapped the same way, and the closing text.
				if(messages.Count == 1)
				{
					errors.Add(string.Format(global::App.Resources.StringTable.dob(), messages[0]));
					return;
				}
				text.Append(global::App.Resources.StringTable.doC());
				bool	isFirst = true;
				foreach(string message in messages)
				{
					if(isFirst == false)
					{
						text.Append(global::App.Resources.StringTable.LocalText487());
					}
					isFirst = false;
					text.Append(global::App.Resources.StringTable.nz());
					text.Append(message);
					text.Append(global::App.Resources.StringTable.nz());
				}
				text.Append(global::App.Resources.StringTable.doc());
				errors.Add(text.ToString());
			}
		}
		
		void global::App.Import2.ISelectionHandler.Select(global::App.Import2.ITypeProvider record, ref System.Collections.ArrayList errors)
		{
			this.Report(record, ref errors);
		}
	}
}
