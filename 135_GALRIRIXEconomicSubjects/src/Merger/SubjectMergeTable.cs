/*
 * Wraps an old, a new and a merged subject for the merge base class. It picks field specifiers by
 * the old subject's kind through SubjectMergeSpecifiers and exposes the merged object as ISubject.
 */
using System.Windows.Forms;
using GALRIRIX.Economic.Import;
using GALRIRIX.Merger;

namespace GALRIRIX.Economic.Subjects.Merger
{
    public class SubjectMergeTable : ObjectValues
    {
        public SubjectMergeTable(ISubject Old,
                                 ISubject New,
                                 ISubject Merged)
            : base(Old, New, Merged, SubjectMergeSpecifiers.GetMergeSpecifiers(Old))
        {
        }

        public ISubject MergedResult
        {
            get { return (ISubject) m_Merged; }
        }
    }
}
