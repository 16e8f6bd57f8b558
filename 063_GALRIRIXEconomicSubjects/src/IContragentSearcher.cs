using System.Collections.Generic;

namespace GALRIRIX.Economic.Subjects
{
	/// <summary>
	/// Интерфейс поиска субъектов по идентификаторам во внешних источниках
	/// </summary>
	public interface IContragentSearcher	
	{
		/// <summary>
		/// Searches external sources by identifier; GetFullInfoOfSubject loads the full record.
		/// </summary>
		IEnumerable<ISubject> SearchSubjects(ISearchBy searchBy, SubjectSourceType source);
		ISubject GetFullInfoOfSubject(ISubjectIdentifier subject);
	}
}
