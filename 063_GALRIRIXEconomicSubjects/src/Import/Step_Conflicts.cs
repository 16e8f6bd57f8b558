/*
 * Exports the subjects involved in import conflicts by collecting each conflict's m_New object and
 * writing the list to the given XML file.
 */
using System.Collections;
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Subjects.Merger;

namespace GALRIRIX.Economic.Subjects.Import
{
    public class Step_Conflicts : Step_ConflictsBase
    {
        protected override void ExporterToXMLFile(ArrayList m_Conflicts , string file_name)
        {
            ArrayList Subjects = new ArrayList();
            foreach ( Conflict c in m_Conflicts )
            {
                Subjects.Add( c.m_New );
            }
            new ExporterToXMLFile( Subjects , file_name ).Do();
        }

    }
}
