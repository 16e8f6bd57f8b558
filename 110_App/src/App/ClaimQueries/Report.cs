/*
 * Builds a Report2 from a CaseBundle by splitting the bundle's creditors and trustee assets into
 * one group per case file. Build takes the petition reference, then FillCreditors and FillTrustee
 * each walk CaseFiles in order and keep only records whose Id equals the file's CaseId. The
 * secured and priority lists are passed through whole, not grouped. The report shares those list
 * objects and the petition with the bundle, so a change made through either one is seen by both.
 */
using Bankruptcy.Core;
using System.Collections.Generic;
using System.Linq;

namespace App.ClaimQueries
{
    public class CreditorGroup
    {
        public IList<CreditorGroupItem> Groups;
        public IList<PriorityCreditor> PriorityCreditors;
        public IList<SecuredCreditor> SecuredCreditors;
    }

    public class CreditorGroupItem
    {
        public CaseFile CaseFile;
        public IList<Creditor2> Creditors;
    }

    public class Report2
    {
        public CreditorGroup Creditors;
        public ReportSection Trustee;
        public Petition Petition;
    }

    public class ReportSection
    {
        public IList<ReportItem> Items;
        public IList<PriorityTrusteeAsset> PriorityAssets;
        public IList<SecuredTrusteeAsset> SecuredAssets;
    }

    public class ReportItem
    {
        public CaseFile CaseFile;
        public IList<TrusteeAsset> Assets;
    }

    public class ReportBuilder
    {
        private readonly CaseBundle bundle;

        public ReportBuilder(CaseBundle bundle)
        {
            this.bundle = bundle;
        }

        /// <summary>
        /// Expects the bundle's Petition, Creditors.Creditors, Trustee.Data and CaseFiles to be
        /// non-null, as CaseBundle's constructor leaves them; a null one throws
        /// NullReferenceException here or in the fill methods.
        /// </summary>
        public Report2 Build()
        {
            Report2 report = new Report2();
            report.Petition = bundle.Petition.Petition;
            FillCreditors(bundle, report);
            FillTrustee(bundle, report);
            return report;
        }

        private void FillTrustee(CaseBundle source, Report2 report)
        {
            report.Trustee = new ReportSection
            {
                Items = new List<ReportItem>(),
                PriorityAssets = source.Trustee.Data.PriorityAssets,
                SecuredAssets = source.Trustee.Data.SecuredAssets
            };

            foreach (var caseFile in source.CaseFiles)
            {
                ReportItem item = new ReportItem
                {
                    Assets = source.Trustee.Data.Assets.Where(x => x.Id == caseFile.CaseId).ToList(),
                    CaseFile = caseFile
                };
                // A case file with no matching asset gets no item, so Items can be shorter than
                // CaseFiles.
                if (item.Assets.Count > 0)
                {
                    report.Trustee.Items.Add(item);
                }
            }
        }

        private void FillCreditors(CaseBundle source, Report2 report)
        {
            report.Creditors = new CreditorGroup
            {
                Groups = new List<CreditorGroupItem>(),
                PriorityCreditors = source.Creditors.Creditors.PriorityCreditors,
                SecuredCreditors = source.Creditors.Creditors.SecuredCreditors
            };

            // For example, case files A and B with creditors whose Ids are A, A and C give one
            // group: A, holding two creditors. B is skipped, and the C creditor appears in no
            // group. A CaseId listed twice yields two groups holding the same creditors.
            foreach (var caseFile in source.CaseFiles)
            {
                CreditorGroupItem item = new CreditorGroupItem
                {
                    Creditors = source.Creditors.Creditors.Creditors.Where(x => x.Id == caseFile.CaseId).ToList(),
                    CaseFile = caseFile
                };
                if (item.Creditors.Count > 0)
                {
                    report.Creditors.Groups.Add(item);
                }
            }
        }
    }
}
