/*
 * Apart from IClearable, each of these UI contracts loads from a subject and takes a write-only
 * ReadOnly flag; all but ITypeControl also save.
 */
using System;

namespace GALRIRIX.Economic.Subjects.UI
{
    public interface IClearable
    {
        void Clear();
    }

    public interface INameControls
    {
        void DataLoad(ISubject em);
        void DataSave(ISubject em);
        /// <summary>
        /// The person-mode switch lives only here; the natural and legal controls instead load and
        /// save their own person type directly.
        /// </summary>
        void SetLegalPersonMode();
        void SetNaturalPersonMode();

        bool ReadOnly { set; }
    }

    public interface INaturalNameControls
    {
        void DataLoad(INaturalPerson np);
        void DataSave(INaturalPerson np);
        void DataLoad(ISubject em);

        bool ReadOnly { set; }
    }

    public interface ILegalNameControls
    {
        void DataLoad(ILegalPerson lp);
        void DataSave(ILegalPerson lp);
        void DataLoad(ISubject em);

        bool ReadOnly { set; }
        bool isToVisible { get; set; }
    }

    public interface ITypeControl
    {
        void DataLoad(ISubject em);

        /// <summary>
        /// Settable here, unlike the get-only CurrentType of ISubjectSourceControl; ChangeEvent is
        /// a handler stored as a property rather than an event.
        /// </summary>
        System.Type CurrentType { get; set; }
        EventHandler ChangeEvent { get; set; }

        bool ReadOnly { set; }
    }
}
