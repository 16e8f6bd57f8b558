/*
 * Holds the launch parameters as plain get/set properties. The exchange program fills them from
 * key=value arguments, validates them, and then copies the connection values into the application
 * settings.
 */
namespace Api
{
    using OBVEVO.DataExchange;

    internal class SessionParameters
    {
        #region Поля

        /// <summary>
        /// Deserialized from the JSON file named by its argument; it stays null when that argument
        /// is absent.
        /// </summary>
        private DataTransferSettings transferSettings;
        /// <summary>
        /// When non-empty, it selects a database file and takes precedence over the server
        /// connection values.
        /// </summary>
        private string inputFile;
        private string login;
        private string procedure;
        /// <summary>
        /// Organisation, Department, Region and Directory become the server, database name, user
        /// and password settings, in that order.
        /// </summary>
        private string organisation;
        /// <summary>
        /// Zero means the argument was not given. A value that fails int parsing also leaves zero,
        /// and validation then treats the connection set as incomplete. The number is copied as a
        /// string into the port setting.
        /// </summary>
        private int accessMode;
        private string department;
        private string region;
        private string directory;
        /// <summary>
        /// Null means the argument was absent. Any given value other than a case-insensitive "true"
        /// stores false. A value alone counts as connection data being present, and it is copied
        /// into the SSL setting.
        /// </summary>
        private bool? isActive;

        #endregion

        #region Свойства, индексаторы и события

        public DataTransferSettings TransferSettings
        {
            get
            {
                return transferSettings;
            }
            set
            {
                transferSettings = value;
            }
        }

        public string InputFile
        {
            get
            {
                return inputFile;
            }
            set
            {
                inputFile = value;
            }
        }

        public string Login
        {
            get
            {
                return login;
            }
            set
            {
                login = value;
            }
        }

        public string Procedure
        {
            get
            {
                return procedure;
            }
            set
            {
                procedure = value;
            }
        }

        public string Organisation
        {
            get
            {
                return organisation;
            }
            set
            {
                organisation = value;
            }
        }

        public int AccessMode
        {
            get
            {
                return accessMode;
            }
            set
            {
                accessMode = value;
            }
        }

        public string Department
        {
            get
            {
                return department;
            }
            set
            {
                department = value;
            }
        }

        public string Region
        {
            get
            {
                return region;
            }
            set
            {
                region = value;
            }
        }

        public string Directory
        {
            get
            {
                return directory;
            }
            set
            {
                directory = value;
            }
        }

        public bool? IsActive
        {
            get
            {
                return isActive;
            }
            set
            {
                isActive = value;
            }
        }

        #endregion
    }
}
