/*
 * Stores a claim report in session values. Start serializes its petition, creditors and trustee
 * with JavaScriptSerializer and saves each JSON string under its own StringTable key.
 */
using App.Resources;

namespace App
{
    namespace Records
    {
        public class StateExporter : global::App.Storage.IStartable
        {
            private readonly global::App.ClaimQueries.Report2 report;

            public StateExporter(global::App.ClaimQueries.Report2 report)
            {
                this.report = report;
            }

            public void Start()
            {
                global::System.Web.Script.Serialization.JavaScriptSerializer serializer = new global::System.Web.Script.Serialization.JavaScriptSerializer();
                // A session is obtained through CreateSession separately for each of the three
                // writes.
                global::App.Efrsb.Messages.SessionValues.CreateSession().Set(StringTable.PetitionKey(), serializer.Serialize(report.Petition));
                global::App.Efrsb.Messages.SessionValues.CreateSession().Set(StringTable.CreditorsKey(), serializer.Serialize(report.Creditors));
                global::App.Efrsb.Messages.SessionValues.CreateSession().Set(StringTable.TrusteeKey(), serializer.Serialize(report.Trustee));
            }
        }
    }
}
