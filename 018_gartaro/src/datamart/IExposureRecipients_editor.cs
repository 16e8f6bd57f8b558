/*
 * Declares an editor that loads its fields from an ExposureRecipients object and saves them back.
 */
using System.Windows.Forms;



namespace gartaro.datamart
{
	public interface IExposureRecipients_editor
	{
		void DataLoad(ExposureRecipients er);
		void DataSave(ExposureRecipients er);
	}
}
