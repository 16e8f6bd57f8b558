/*
 * Per-source view settings: an expanded flag that starts false, and a caption behind getter and
 * setter methods.
 */
using System.Runtime.InteropServices;

namespace Dialogs2;

[ComVisible(true)]
public class ViewOptions
{
	public bool IsExpanded;

	private string caption;

	public ViewOptions()
	{
		IsExpanded = false;
	}

	public string Caption()
	{
		return caption;
	}

	public void SetCaption(string value)
	{
		caption = value;
	}
}
