using DebtorProcedures;

namespace Licensing
{
    public class LicenseOptions
    {
        private bool _hasPGPFormat;
        private ViewMode _kEYId;
        private string _EncryptedZip;

        public bool Enabled
        {
            get { return _hasPGPFormat; }
            set
            {
                _hasPGPFormat = value;
                if (value)
                {
                    Mode = ViewMode.Hidden;
                }
            }
        }

        public ViewMode Mode
        {
            get { return _kEYId; }
            set { _kEYId = value; }
        }

        public string Label
        {
            get { return _EncryptedZip; }
            set { _EncryptedZip = value; }
        }
    }
}
