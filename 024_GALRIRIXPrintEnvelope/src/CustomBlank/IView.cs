/*
 * Describes a view that holds the current blank, page, field specification and image. It attaches
 * a blank, or a page by number, offers two zoom modes and tracks selected objects.
 */
using System;
using System.Drawing;

namespace GALRIRIX.PrintEnvelope.CustomBlank {
	public interface IView {
		event EventHandler OnChangeField;

		event EventHandler OnChangePage;

		ICustomBlank CurrentBlank { get; set; }

		IPageSpecification CurrentPage { get; set; }

		IFieldSpecification CurrentSpecification { get; set; }

		Image CurrentImage { get; set; }

		bool IsMultiselect { get; }

		void Attach(ICustomBlank blank);

		void AttachPage(int numPage);

		void ZoomReal();

		void ZoomAdapt();

		void Select(object o, bool mult);

		bool IsSelect(object o);
	}
}
