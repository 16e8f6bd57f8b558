/*
 * Declares the OS group numbers 1 to 5 and the read-only view of an OS item, which adds group
 * identifiers, end cost, creation date, actual count and actual price.
 */
using System;

namespace GALRIRIX.Interop.Application1C.Import.Km.OS
{

	public enum EnumGroupOS
	{
		Building = 1,
		Construction = 2,
		ControlMeans = 3,
		MachineryAndEquipment = 4,
		Cars = 5
	}



	/// <summary>
	/// описание объекта Kм. Объектов ОС.
	/// </summary>
	public interface IKmItemOS : IKmItem
	{
		string IdentifierGroupOS {get;}
		int			IdGroupOS{get;}
		double		EndCost{get;}
		DateTime DateCreate{get;}
		int			ActualCount{get;}
		double		ActualPrice{get;}

	}
}
