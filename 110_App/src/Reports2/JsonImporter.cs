/*
 * Reads a JSON array of vendors from the TextValue16 column of a manager procedure row. It copies
 * each vendor's fields into a Shipment and returns the shipments as an array.
 */
namespace Reports2
{
    using App.Forms2;
    using BankCards;
    using CreditorRegistry;
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Web.Script.Serialization;

    public class JsonImporter
    {
        public static Shipment[] ImportRecords(ManagerProcedureDataSet.ManagerProcedureRow exportMovement, DateTime? date = null)
        {
            var vendors = new JavaScriptSerializer().Deserialize<List<Vendor>>(exportMovement.TextValue16);
            var shipments = new List<Shipment>();
            // JSON that deserializes to null or to an empty list yields an empty array rather than
            // null.
            if ((vendors != null) && (vendors.Count > 0))
            {
                foreach (Vendor vendor in vendors)
                {
                    var item = new Shipment
                    {
                        TrackingCode = vendor.BankAccount,
                        CarrierName = vendor.LegalName,
                        OriginCity = vendor.TradeName,
                        DestinationCity = vendor.TaxId,
                        Route = new Notice
                        {
                            A = vendor.ContactEmail,
                            a = vendor.ContactPhone,
                            B = vendor.SwiftCode
                        },
                        ServiceLevel = vendor.RegistrationNumber,
                        Remarks = vendor.Remarks
                    };
                    shipments.Add(item);
                }
            }
            return shipments.ToArray();
        }
    }
}
