/*
 * Declares void methods that add and remove a field specification.
 */
namespace GALRIRIX.PrintEnvelope.CustomBlank.UI {
	public interface IFielder {
		void AddField( IFieldSpecification specification );
		
		void RemoveField( IFieldSpecification specification );
	}
}
