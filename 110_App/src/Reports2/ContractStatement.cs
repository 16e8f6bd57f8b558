/*
 * Builds an OrderRecord from a manager row and its procedure row. The public overload that takes
 * only a procedure loads the manager by ManagerId, and the context overload passes in its own
 * linked rows. Both end in the private builder, which copies columns across and uses null wherever
 * a column is DB-null.
 */
using App.Core;
using App.Forms2;
using CreditorRegistry;
using DataAccess;

namespace Reports2
{
    public class ContractStatement
    {
        public static OrderRecord BuildStatement(ManagerProcedureDataSet.ManagerProcedureRow procedure)
        {
            // Takes the first row of the loaded Managers table, so the load must return at least
            // one row for this index to exist.
            ManagerDataSet.ManagerRow manager = DebtorRepository2.LoadManagers(procedure.ManagerId).Managers[0];
            return BuildStatement(manager, procedure);
        }

        public static OrderRecord BuildStatement(PersonalPropertyContext context)
        {
            return BuildStatement(context.AccountLink, context.OwnerLink);
        }

        /// <summary>
        /// Each optional column is read only after its Is…Null check, because reading a DB-null
        /// column of a typed row throws. A guarded column that is null becomes a plain null
        /// instead.
        /// </summary>
        private static OrderRecord BuildStatement(ManagerDataSet.ManagerRow manager, ManagerProcedureDataSet.ManagerProcedureRow procedure)
        {
            ContactInfo2 contact = new ContactInfo2();
            contact.SetStreet(!manager.IsColumn16Null() ? manager.Column16 : null);
            contact.SetCity(!manager.IsColumn18Null() ? manager.Column18 : null);
            contact.SetRegion(!manager.IsColumn19Null() ? manager.Column19 : null);
            contact.SetPostalCode(!manager.IsColumn17Null() ? manager.Column17 : null);

            AddressInfo managerAddress = new AddressInfo();
            managerAddress.SetLine1(!manager.IsColumn27Null() ? manager.Column27 : null);
            // Line2 is set to null explicitly on both addresses and never filled from either row.
            managerAddress.SetLine2(null);
            managerAddress.SetCountry(!manager.IsColumn26Null() ? manager.Column26 : null);

            AddressInfo procedureAddress = new AddressInfo();
            procedureAddress.SetLine1(!procedure.IsColumn10Null() ? procedure.TextValue4 : null);
            procedureAddress.SetLine2(null);
            procedureAddress.SetCountry(!procedure.IsColumn09Null() ? procedure.TextValue3 : null);

            // Priority takes the procedure's ContactOverride when it is non-empty. Otherwise it
            // falls back to the manager's Column41, or to null.
            string contactText = procedure.ContactOverride;
            if (string.IsNullOrEmpty(contactText))
                contactText = !manager.IsColumn41Null() ? manager.Column41 : null;

            OrderRecord record = new OrderRecord();
            record.OrderId = manager.Column03;
            record.ReferenceNumber = manager.Column02;
            record.CustomerName = manager.Column04;
            record.CustomerEmail = !manager.IsColumn30Null() ? manager.Column30 : null;
            record.Status = !manager.IsColumn25Null() ? manager.Column25 : null;
            record.ShippingAddress = contact;
            record.Payment = managerAddress;
            record.Refund = procedureAddress;
            record.Comments = !manager.IsColumn60Null() ? manager.Column60 : null;
            record.TrackingNumber = !manager.IsColumn08Null() ? manager.Column08 : null;
            record.Priority = contactText;
            return record;
        }
    }
}
