/*
 * Declares an editor that loads and saves lists of EFRSB property classes, and the handler type
 * used when an EFRSB type is chosen.
 */
using System.Collections.Generic;
namespace gartaro.datamart
{
	public interface IEfrsb_property_classes_editor
	{
		void DataLoad(IList<Efrsb_property_class> classes);
		void DataSave(List<Efrsb_property_class> classes);
	}
	public delegate void EfrsbTypeChoosedEventHandler(bool asOnEfrsbChecked);
}
