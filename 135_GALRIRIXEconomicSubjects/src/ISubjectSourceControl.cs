/*
 * Contract for a control that loads and saves a subject, reports its current type, takes a
 * write-only read-only flag and creates a mock subject.
 */
using System;

namespace GALRIRIX.Economic.Subjects
{
    interface ISubjectSourceControl
    {
        void DataLoad(GALRIRIX.Economic.Subjects.ISubject em);
        void DataSave(GALRIRIX.Economic.Subjects.ISubject em);

        Type CurrentType { get; }
        bool ReadOnly { set; }

        GALRIRIX.Economic.Subjects.ISubject CreateMockSubject ();
    }
}
