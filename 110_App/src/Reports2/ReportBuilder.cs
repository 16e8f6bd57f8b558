/*
 * Builds a balance summary as a TransferPair from asset nodes. Source holds the non-current
 * section and Target the current section. SourceAmount is read from a total node holding both
 * sections, and TargetAmount from the liabilities section. Each section's children are mapped into
 * three nested levels (CreditorRecord, StatementBlock, StatementLine), and every level carries a
 * ContactPair of current and prior amounts. At every level the name marker is replaced. Two
 * AppConfig flags shape the result: ShowComments picks market over estimated values, and
 * ShowThumbnails decides whether the value-added-tax group appears.
 */
using AmaCore;

using App.Core;

using App.Data4;

using App.Forms2;

using App.Resources;

using AppointmentSync;

using BankCards;

using CreditorRegistry;

using DataAccess;

using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;

namespace Reports2
{
    internal class ReportBuilder
    {
        /// <summary>
        /// Both the account and the asset nodes are loaded by the procedure's IdentifierValue4.
        /// </summary>
        public static TransferPair BuildBalance(ManagerProcedureDataSet.ManagerProcedureRow procedure)
        {
            DebtAccount account = RecordRepository2.LoadByKey(procedure.IdentifierValue4);

            System.Collections.IList nodes = AssetNode.LoadNodes(procedure.IdentifierValue4, account);

            AssetNode nonCurrent = AssetNode.CreateNonCurrentSection(nodes);
            AssetNode current = AssetNode.CreateCurrentSection(nodes);

            // The total node has an empty Guid and no stored data of its own; the two sections are
            // attached as children before its amounts are read.
            AssetNode total = new AssetNode(Guid.Empty, StringTable.BalanceTotalName(), RecordHelper.AssetsType.Summary, RecordHelper.PropertyCategory.Common);

            AssetNode liabilities = AssetNode.CreateLiabilitiesSection(account);

            total.AddChild(nonCurrent);
            total.AddChild(current);

            TransferPair balance = new TransferPair();

            // Only three levels below each section are carried over; children of statement lines
            // are not mapped.
            balance.Source = new CreditorGroup { GroupName = nonCurrent.Name.Replace(StringTable.NameMarker(), StringTable.NameMarkerReplacement()), Creditors = nonCurrent.GetChildren().Select(ToCreditorRecord).ToList(), Representative = CreateAmounts(nonCurrent) };
            balance.Target = new CreditorGroup { GroupName = current.Name.Replace(StringTable.NameMarker(), StringTable.NameMarkerReplacement()), Creditors = current.GetChildren().Select(ToCreditorRecord).ToList(), Representative = CreateAmounts(current) };
            balance.SourceAmount = CreateAmounts(total);
            balance.TargetAmount = CreateAmounts(liabilities);

            return balance;
        }

        /// <summary>
        /// Same assembly as the row overload, but the account is context.Contracts and the nodes
        /// are built from the context's categories.
        /// </summary>
        public static TransferPair BuildBalance(PersonalPropertyContext context)
        {
            DebtAccount account = context.Contracts;

            System.Collections.IList nodes = LoadAssetNodes(context, account);
            AssetNode nonCurrent = AssetNode.CreateNonCurrentSection(nodes);
            AssetNode current = AssetNode.CreateCurrentSection(nodes);
            AssetNode total = new AssetNode(Guid.Empty, StringTable.BalanceTotalName(), RecordHelper.AssetsType.Summary, RecordHelper.PropertyCategory.Common);

            AssetNode liabilities = AssetNode.CreateLiabilitiesSection(account);

            total.AddChild(nonCurrent);
            total.AddChild(current);
            TransferPair balance = new TransferPair();

            balance.Source = new CreditorGroup { GroupName = nonCurrent.Name.Replace(StringTable.NameMarker(), StringTable.NameMarkerReplacement()), Creditors = nonCurrent.GetChildren().Select(ToCreditorRecord).ToList(), Representative = CreateAmounts(nonCurrent) };
            balance.Target = new CreditorGroup { GroupName = current.Name.Replace(StringTable.NameMarker(), StringTable.NameMarkerReplacement()), Creditors = current.GetChildren().Select(ToCreditorRecord).ToList(), Representative = CreateAmounts(current) };
            balance.SourceAmount = CreateAmounts(total);
            balance.TargetAmount = CreateAmounts(liabilities);

            return balance;
        }

        private static System.Collections.IList LoadAssetNodes(PersonalPropertyContext context, DebtAccount account)
        {
            List<AssetNode> nodes = new List<AssetNode>();

            // Deferred query: it runs only in the foreach, ordered by assets type code and then
            // sort order, and drops hidden categories and the ShowAll group.
            IOrderedEnumerable<ItemGroup.AssetCategoryRow> categories = context.GetUnflaggedReconciliations()
                .Where(category => category.IsVisible() && category.Id != RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.ShowAll))
                .OrderBy(category => category.AssetsTypeCode)
                .ThenBy(category => category.SortOrder);

            ItemGroup groups = new ItemGroup();

            // Every unflagged category, including hidden ones and ShowAll, is copied into the
            // group set that Calculate receives.
            groups.Categories.Merge(context.GetUnflaggedReconciliations().CopyToDataTable());

            foreach (ItemGroup.AssetCategoryRow category in categories)
            {
                AssetNode node = new AssetNode(category.Id, category.Name, (RecordHelper.AssetsType)category.AssetsTypeCode, RecordHelper.PropertyCategory.Common);

                if (node.GroupId == RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.DebtorsDebt))
                {
                    // Only unverified debtors are kept; the query is re-evaluated by Count and
                    // again by CopyToDataTable.
                    var debtors = context.Commitments.Debtors.Where(debtor => !debtor.IsVerified);

                    // CopyToDataTable throws on an empty sequence, so with no unverified debtors
                    // the node is left unloaded.
                    if (debtors.Count() > 0)
                    {
                        DebtorsDataSet debtorsData = new DebtorsDataSet();

                        debtorsData.Debtors.Merge(debtors.CopyToDataTable());

                        node.Load(debtorsData);
                    }
                }
                else
                {
                    node.Load(account);
                }

                // Calculate runs for every node, including a value-added-tax node that is dropped
                // below.
                AssetNode.Calculate(account, groups, node);
                if (node.GroupId == RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.CashAssets) || node.GroupId == RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.DebtorsDebt))
                {
                    // Set after Calculate, so cash and debtor-debt nodes always report zero market
                    // and estimated amounts, whatever was calculated.
                    node.MarketAmount = 0;
                    node.EstimatedAmount = 0;
                }

                if (!AppConfig.Current().ShowThumbnails && node.GroupId == RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.ValueAddedTax))
                {
                    continue;
                }

                nodes.Add(node);
            }

            return nodes;
        }

        /// <summary>
        /// Primary holds current values and Secondary holds prior ones; width is book value and
        /// height is market or estimated value. For example, book 100, market 80 and estimated 90
        /// give a primary of (100, 80) when ShowComments is on and (100, 90) when it is off.
        /// </summary>
        private static ContactPair CreateAmounts(AssetNode node)
        {
            Measurements primary = new Measurements();
            primary.SetWidth(node.BookValue());
            primary.SetHeight(AppConfig.Current().ShowComments ? node.MarketValue() : node.EstimatedValue());

            Measurements secondary = new Measurements();
            secondary.SetWidth(node.PriorBookValue());
            secondary.SetHeight(AppConfig.Current().ShowComments ? node.PriorMarketValue() : node.PriorEstimatedValue());

            return new ContactPair { Primary = primary, Secondary = secondary };
        }

        private static CreditorRecord ToCreditorRecord(AssetNode node)
        {
            return new CreditorRecord
            {
                Name = node.Name.Replace(StringTable.NameMarker(), StringTable.NameMarkerReplacement()),
                Holder = CreateAmounts(node),
                Claims = node.GetChildren().Select(ToStatementBlock).ToList()
            };
        }

        private static StatementBlock ToStatementBlock(AssetNode node)
        {
            return new StatementBlock
            {
                Label = node.Name.Replace(StringTable.NameMarker(), StringTable.NameMarkerReplacement()),
                Balance = CreateAmounts(node),
                Lines = node.GetChildren().Select(ToStatementLine).ToList()
            };
        }

        private static StatementLine ToStatementLine(AssetNode node)
        {
            return new StatementLine
            {
                Description = node.Name.Replace(StringTable.NameMarker(), StringTable.NameMarkerReplacement()),
                Amount = CreateAmounts(node)
            };
        }
    }
}
