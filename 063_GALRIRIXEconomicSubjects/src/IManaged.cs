/*
 * Exposes the chief info as a read-only property whose own fields are writable.
 */
namespace GALRIRIX.Economic.Subjects
{
	public interface IManaged
	{ 
		IChiefInfo Chief {get;}
	}
}
