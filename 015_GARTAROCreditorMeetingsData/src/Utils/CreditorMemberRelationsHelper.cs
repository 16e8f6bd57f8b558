/*
 * Adds two named relations to a CreditorMemberDS and walks them: Contact to CreditorRegistry by
 * contact_id, and CreditorRegistry to CreditorClaim by registry_id. CreateRelations must run on a
 * data set before any lookup, since every lookup finds its relation by name. Navigation runs down
 * from a contact through its registry rows to claims, or up from a claim to its registry and
 * contact.
 */
using GARTARO.CreditorMeetings.Data.DataSet;
using System.Collections.Generic;
using System.Linq;

namespace GARTARO.CreditorMeetings.Data.Utils
{
    public static class CreditorMemberRelationsHelper
    {
        private const string CREDITOR_REGISTRY_TO_CREDITOR_FK = "CreditorRegistry_Creditor_FK";
        private const string CREDITOR_CLAIM_TO_CREDITOR_REGISTRY_FK = "CreditorClaim_CreditorRegistry_FK";

        /// <summary>
        /// Relations.Add also creates a unique constraint on the parent column and a foreign key on
        /// the child by default, so rows already loaded must satisfy them. A second call fails
        /// because the names are already taken.
        /// </summary>
        public static void CreateRelations(this CreditorMemberDS memberDS)
        {
            memberDS.Relations.Add(CREDITOR_REGISTRY_TO_CREDITOR_FK, memberDS.Contact.contact_idColumn, memberDS.CreditorRegistry.contact_idColumn);
            memberDS.Relations.Add(CREDITOR_CLAIM_TO_CREDITOR_REGISTRY_FK, memberDS.CreditorRegistry.registry_idColumn, memberDS.CreditorClaim.registry_idColumn);
        }

        public static IEnumerable<CreditorMemberDS.CreditorRegistryRow> GetLinkedCreditorRegistry(this CreditorMemberDS.ContactRow creditorRow)
        {
            return creditorRow.GetChildRows(CREDITOR_REGISTRY_TO_CREDITOR_FK).Cast<CreditorMemberDS.CreditorRegistryRow>();
        }

        public static IEnumerable<CreditorMemberDS.CreditorClaimRow> GetLinkedClaims(this CreditorMemberDS.CreditorRegistryRow crRow)
        {
            return crRow.GetChildRows(CREDITOR_CLAIM_TO_CREDITOR_REGISTRY_FK).Cast<CreditorMemberDS.CreditorClaimRow>();
        }

        /// <summary>
        /// Lazily flattens the claims of every registry row of the contact, and yields nothing when
        /// the contact has no registry rows.
        /// </summary>
        public static IEnumerable<CreditorMemberDS.CreditorClaimRow> GetLinkedClaims(this CreditorMemberDS.ContactRow creditorRow)
        {
            foreach (var cr in GetLinkedCreditorRegistry(creditorRow))
                foreach (var cc in GetLinkedClaims(cr))
                {
                    yield return cc;
                }
        }

        public static CreditorMemberDS.ContactRow GetCreditor(this CreditorMemberDS.CreditorClaimRow claim)
        {
            var registry = claim.GetRegistry();
            // A claim with no parent registry row yields null instead of a null dereference.
            if (registry == null)
            {
                return null;
            }
            return registry.GetCreditor();
        }

        public static CreditorMemberDS.ContactRow GetCreditor(this CreditorMemberDS.CreditorRegistryRow crRow)
        {
            return crRow.GetParentRow(CREDITOR_REGISTRY_TO_CREDITOR_FK) as CreditorMemberDS.ContactRow;
        }

        public static CreditorMemberDS.CreditorRegistryRow GetRegistry(this CreditorMemberDS.CreditorClaimRow claim)
        {
            return claim.GetParentRow(CREDITOR_CLAIM_TO_CREDITOR_REGISTRY_FK) as CreditorMemberDS.CreditorRegistryRow;
        }
    }
}
