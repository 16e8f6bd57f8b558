/*
 * Record mapper whose Map ignores its arguments and always returns null; ThemeEditorForm installs
 * it on its dialog.
 */
using System.Runtime.InteropServices;

namespace App.Dialogs
{
	[ComVisible(true)]
	public class EmptyResultHandler : global::App.Import2.IRecordMapper
	{
		public global::App.Import2.ITypeProvider Map(global::App.Core2.INode node, global::App.Import2.ITypeProvider source, global::App.Import2.ITypeProvider target)
		{
			return null;
		}
	}
}
