/*
 * Holds two values carried between steps: a Guid procedure id and an integer outcome source type.
 * Both are plain read-write properties over private fields.
 */
using System;

namespace GARTARO.Data.CS.ProcedureRegister.Model
{
    public sealed class TempDataExchange
    {
        private Guid _manProcId;
        private int _outcomeSourceType;

        public Guid ManProcId
        {
            get
            {
                return _manProcId;
            }
            set
            {
                _manProcId = value;
            }
        }

        public int OutcomeSourceType
        {
            get
            {
                return _outcomeSourceType;
            }
            set
            {
                _outcomeSourceType = value;
            }
        }

        public TempDataExchange()
        {
            ManProcId = Guid.Empty;
            OutcomeSourceType = 0;
        }

        /// <summary>
        /// This constructor sets only the id, so OutcomeSourceType keeps its default of 0, the same
        /// value the parameterless constructor assigns.
        /// </summary>
        public TempDataExchange(Guid manProcId)
        {
            ManProcId = manProcId;
        }
    }
}
