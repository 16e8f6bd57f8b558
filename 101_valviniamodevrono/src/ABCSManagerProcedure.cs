/*
 * Holds four Guid identifiers and three strings as a plain read-write data record with no
 * behavior; unset Guids stay Guid.Empty and unset strings stay null.
 */
using System;
using System.Windows.Forms;

namespace valvinia.mod.evrono {    
    /// <summary>
    /// The attribute lets field-based .NET serializers persist the backing fields behind every
    /// property.
    /// </summary>
    [System.Serializable]
    public class EVRONOManagerProcedure {
        public Guid manager_id {
            get; set;
        }
        public Guid deptor_id {
            get; set;
        }
        public Guid procedure_id {
            get; set;
        }
        public Guid manproc_id {
            get; set;
        }

        public string FileStorageInBox {
            get; set;
        }

        public string Name {
            get; set;
        }

        public string ProcedureShortName {
            get; set;
        }

    }
}
