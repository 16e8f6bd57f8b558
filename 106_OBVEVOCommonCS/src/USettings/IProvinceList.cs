using System.Collections;
using System.Windows.Forms;

namespace OBVEVO.Common.CS.USettings
{

  // IProvince_home and IProvince are used to build a province combo on the address control
  // that a form may be wired to. The interface allows us to change the wiring based on
  // whether any given form has access to a full list of provinces or not.
	public interface IProvince_home
	{ 
		/// <summary>
		/// A non-generic IList, so items must be cast to IProvince.
		/// </summary>
		IList Provinces
		{
			get;
		}
	}

	/// <summary>
	/// An item in the province combo, shown by its Name.
	/// </summary>
	public interface IProvince
	{
		string Name
		{
			get;
			set;
		}
	}
}
