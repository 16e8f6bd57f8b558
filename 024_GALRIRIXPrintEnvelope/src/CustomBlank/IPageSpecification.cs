/*
 * Describes a page: a background image path and a non-generic list of fields, changed through
 * AddField and RemoveField.
 */
using System;
using System.Collections;

namespace GALRIRIX.PrintEnvelope.CustomBlank {
	public interface IPageSpecification {
		event System.EventHandler OnChange;

		string BackgroundImagePath { get; set; }

		IList Fields { get; }

		IFieldSpecification AddField(IFieldSpecification field);

		void RemoveField(IFieldSpecification field);
	}
}
