/*
 * Carries debtor data as plain read-write properties over private fields: an id, a full name, a
 * short name, an INN and an integer manager type. No property validates or changes its value, so
 * the object holds exactly what callers assign.
 */
using System;

namespace GARTARO.Data.CS.ProcedureRegister.Model
{
    public sealed class TempDebtor
    {
        private Guid _id;
        private string _fullName;
        private string _inn;
        private string _name;
        private int _managerType;

        public Guid Id
        {
            get
            {
                return _id;
            }
            set
            {
                _id = value;
            }
        }

        public string FullName
        {
            get
            {
                return _fullName;
            }
            set
            {
                _fullName = value;
            }
        }

        public string Inn
        {
            get
            {
                return _inn;
            }
            set
            {
                _inn = value;
            }
        }

        public string Name
        {
            get
            {
                return _name;
            }
            set
            {
                _name = value;
            }
        }

        public int ManagerType
        {
            get
            {
                return _managerType;
            }
            set
            {
                _managerType = value;
            }
        }

        /// <summary>
        /// Leaves every field at its default: Id is Guid.Empty, the three strings are null and
        /// ManagerType is 0. Callers must assign the values they need.
        /// </summary>
        public TempDebtor() { }
    }
}
