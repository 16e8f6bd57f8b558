/*
 * Holds process-wide settings in one Hashtable behind typed properties, reached through the static
 * Instance. String properties read null until they are set, and the two flags are seeded in the
 * constructor.
 */
using System.Collections;
using App.Resources;
using log4net;

namespace App.Appointments
{
    public sealed class AppSettings2
    {
        internal static ILog Logger = LogManager.GetLogger(StringTable.BLd());

        private Hashtable values;

        private const string TempKey = "tmp";
        private const string TemplateKey = "tpl";
        private const string CustomTemplateKey = "tpl/custom";
        private const string SilenceKey = "silence";
        private const string SkeletonKey = "skeleton";
        private const string AppKey = "app";

        public static readonly AppSettings2 Instance = new AppSettings2();

        public string TempDirectory
        {
            // A missing key yields null through the Hashtable indexer, so this property reads null
            // until it is assigned.
            get { return (string)values[StringTable.BLa()]; }
            set { values[StringTable.BLa()] = value; }
        }

        public bool SilenceMode
        {
            get { return (bool)values[StringTable.BLB()]; }
            set { values[StringTable.BLB()] = value; }
        }

        public bool SkeletonMode
        {
            get { return (bool)values[StringTable.BLb()]; }
            set { values[StringTable.BLb()] = value; }
        }

        public string TemplateDirectory
        {
            get { return (string)values[StringTable.BLC()]; }
            set { values[StringTable.BLC()] = value; }
        }

        public string CustomTemplateDirectory
        {
            get
            {
                // Falls back to the TemplateDirectory entry when no custom value was ever stored.
                // Assigning null still stores the key, so the getter then returns null instead of
                // falling back.
                if (values.ContainsKey(StringTable.BLc()))
                {
                    return (string)values[StringTable.BLc()];
                }

                return (string)values[StringTable.BLC()];
            }
            set { values[StringTable.BLc()] = value; }
        }

        public string AppDirectory
        {
            get { return (string)values[StringTable.BLD()]; }
            set { values[StringTable.BLD()] = value; }
        }

        private AppSettings2()
        {
            values = new Hashtable();
            // Unboxing a missing entry to bool would throw, so both flags need a value before
            // their getters run.
            SilenceMode = false;
            SkeletonMode = false;
        }
    }
}
