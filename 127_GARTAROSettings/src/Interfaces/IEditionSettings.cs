/*
 * Exposes a settable product edition, which AmaSettings stores as given.
 */
using GARTARO.Settings.Model;

namespace GARTARO.Settings.Interfaces {
	public interface IEditionSettings {
		ProductEditions ProductEdition { get; set; }
	}

}
