/*
 * Turns report data into text and XML fragments: one-line descriptions of movable, valuable and
 * custom property items, a decision summary paragraph, and XML strings for account balances, owner
 * details, asset totals, asset group tables, debtor summaries and report dates. Each XML builder
 * makes its own XmlDocument, adds elements named by StringTable entries and returns InnerXml, so
 * the fragments do not depend on each other's call order. Data come from this.Loans(),
 * this.Payments(), this.abjx and repository or service classes. AddPropertyItems is built from
 * BuildEntityList, BuildNodeElement, AppendAmountNodes and CreateAmountElement, and BuildDateXml
 * hands most of its work to FillDocumentDate. CalculateBalance picks one of two summing paths and
 * returns reviewed fees minus expenses.
 */
#pragma warning disable 1591

namespace Reports
{
    #region Using Directives

    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.Data;
    using System.Linq;
    using System.Text;
    using System.Xml;
    using System.Web.Script.Serialization;
    using Microsoft.VisualBasic.CompilerServices;

    using OBVEVO.Domain.Procedures;
    using OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization;
    using AmaCore;
    using App.Resources;
    using App.Data4;
    using AppointmentSync;
    using CreditorRegistry;
    using DataAccess;
    using DataSync;

    #endregion

    public abstract partial class ReportBase
    {
        /// <summary>
        /// Builds the description in a fixed order: an ownership lead-in, then each non-empty
        /// vehicle attribute with its own format, then the mortgagee name, then a trailing share
        /// note for one ownership kind. Fields that are null or empty add nothing, so an item with
        /// only a name and a kind of BpW() yields just the name.
        /// </summary>
        private string FormatMovableItem(MovableItem item)
        {
            System.Text.StringBuilder sb = new System.Text.StringBuilder();
            // Both BpW() and Bpu() start with the bare name. Any other kind starts with a share
            // prefix followed by the name declined into the accusative case.
            if (item.OwnershipKind == StringTable.BpW() || item.OwnershipKind == StringTable.Bpu())
            {
                sb.Append(item.Name);
            }
            else
            {
                // When a share amount is given it is put into the bTE() format. Without one, the
                // fixed bTe() text is used instead.
                if (!string.IsNullOrEmpty(item.OwnershipAmount))
                {
                    sb.AppendFormat(StringTable.bTE(), item.OwnershipAmount);
                }
                else
                {
                    sb.Append(StringTable.bTe());
                }
                sb.AppendFormat(StringTable.bTF(), TextUtils.DeclinePhrase(item.Name, OBVEVO.Domain.Declension.Padezh.Accusative));
            }
            // RX() is shared by brand, model, number, passport and colour, so those values come
            // out with the same separator pattern. The other attributes each have their own
            // labelled format.
            if (!string.IsNullOrEmpty(item.VehicleBrand))
            {
                sb.AppendFormat(StringTable.RX(), item.VehicleBrand);
            }
            if (!string.IsNullOrEmpty(item.VehicleModel))
            {
                sb.AppendFormat(StringTable.RX(), item.VehicleModel);
            }
            if (!string.IsNullOrEmpty(item.VehicleNumber))
            {
                sb.AppendFormat(StringTable.RX(), item.VehicleNumber);
            }
            if (!string.IsNullOrEmpty(item.MadeYear))
            {
                sb.AppendFormat(StringTable.bTf(), item.MadeYear);
            }
            if (!string.IsNullOrEmpty(item.VehiclePassport))
            {
                sb.AppendFormat(StringTable.RX(), item.VehiclePassport);
            }
            if (!string.IsNullOrEmpty(item.GosRegNumber))
            {
                sb.AppendFormat(StringTable.bTG(), item.GosRegNumber);
            }
            if (!string.IsNullOrEmpty(item.Color))
            {
                sb.AppendFormat(StringTable.RX(), item.Color);
            }
            if (!string.IsNullOrEmpty(item.ManufacturerContry))
            {
                sb.AppendFormat(StringTable.bTg(), item.ManufacturerContry);
            }
            if (!string.IsNullOrEmpty(item.EngineModel))
            {
                sb.AppendFormat(StringTable.bTH(), item.EngineModel);
            }
            if (!string.IsNullOrEmpty(item.EngineType))
            {
                sb.AppendFormat(StringTable.bTh(), item.EngineType);
            }
            if (!string.IsNullOrEmpty(item.EngineNumber))
            {
                sb.AppendFormat(StringTable.bTI(), item.EngineNumber);
            }
            if (!string.IsNullOrEmpty(item.EnginePower))
            {
                sb.AppendFormat(StringTable.bTi(), item.EnginePower);
            }
            if (!string.IsNullOrEmpty(item.EngineVolume))
            {
                sb.AppendFormat(StringTable.bTJ(), item.EngineVolume);
            }
            if (!string.IsNullOrEmpty(item.ChassisNumber))
            {
                sb.AppendFormat(StringTable.bTj(), item.ChassisNumber);
            }
            if (!string.IsNullOrEmpty(item.BodyNumber))
            {
                sb.AppendFormat(StringTable.bTK(), item.BodyNumber);
            }
            if (!string.IsNullOrEmpty(item.EcologicalClass))
            {
                sb.AppendFormat(StringTable.bTk(), item.EcologicalClass);
            }
            if (!string.IsNullOrEmpty(item.ManufacturerOrganization))
            {
                sb.AppendFormat(StringTable.bTL(), item.ManufacturerOrganization);
            }
            // Only a mortgagee with a non-empty Name adds text. A mortgagee object with an empty
            // name adds nothing.
            if (item.MortgageeItem != null)
            {
                var m = item.MortgageeItem;
                if (!string.IsNullOrEmpty(m.Name))
                {
                    sb.AppendFormat(StringTable.bTl(), m.Name);
                }
            }
            // Only Bpu() gets the trailing share note, so for that kind the share appears after
            // the details and not before them. For example, a Bpu() item with amount "1/2" yields
            // the name, then the details, then "1/2" formatted by bTM().
            if (item.OwnershipKind == StringTable.Bpu())
            {
                if (!string.IsNullOrEmpty(item.OwnershipAmount))
                {
                    sb.AppendFormat(StringTable.bTM(), item.OwnershipAmount);
                }
                else
                {
                    sb.Append(StringTable.bTm());
                }
            }
            return sb.ToString();
        }

        /// <summary>
        /// Valuable items carry no ownership share or vehicle data. The result is the name,
        /// followed by the mortgagee fragment when a mortgagee with a non-empty name is attached.
        /// </summary>
        private string FormatValueableItem(ValueableItem item)
        {
            System.Text.StringBuilder sb = new System.Text.StringBuilder();
            sb.Append(item.Name);
            if (item.MortgageeItem != null)
            {
                var m = item.MortgageeItem;
                if (!string.IsNullOrEmpty(m.Name))
                {
                    sb.AppendFormat(StringTable.bTl(), m.Name);
                }
            }
            return sb.ToString();
        }

        private string FormatCustomItem(CustomItem item)
        {
            System.Text.StringBuilder sb = new System.Text.StringBuilder();
            if (Conversions.ToDouble(item.OwnershipType) != 1d)
            {
                sb.Append(item.Name);
            }
            else
            {
                if (!string.IsNullOrEmpty(item.OwnershipAmount))
                {
                    sb.AppendFormat(StringTable.bTE(), item.OwnershipAmount);
                }
                else
                {
                    sb.Append(StringTable.bTe());
                }
                sb.AppendFormat(StringTable.bTF(), TextUtils.DeclinePhrase(item.Name, OBVEVO.Domain.Declension.Padezh.Accusative));
            }
            int q = 0;
            // Quantity is added only when it parses as an int and is above zero. "3" is added,
            // while "0", "-1" and "2.5" are left out, because "2.5" fails int.TryParse before the
            // double check runs.
            if ((int.TryParse(item.Quantity, out q))
                && (Conversions.ToDouble(item.Quantity) > 0))
            {
                sb.AppendFormat(StringTable.RX(), item.Quantity);
            }
            if (item.MortgageeItem != null)
            {
                var m = item.MortgageeItem;
                if (!string.IsNullOrEmpty(m.Name))
                {
                    sb.AppendFormat(StringTable.bTl(), m.Name);
                }
            }
            // Type 2 is the only case with a trailing share note. A bTM() note with the amount is
            // used when one is given, otherwise the fixed bTm() text.
            if (Conversions.ToDouble(item.OwnershipType) == 2d)
            {
                if (!string.IsNullOrEmpty(item.OwnershipAmount))
                {
                    sb.AppendFormat(StringTable.bTM(), item.OwnershipAmount);
                }
                else
                {
                    sb.AppendFormat(StringTable.bTm());
                }
            }
            return sb.ToString();
        }

        /// <summary>
        /// Assembles the decision paragraph from fragments in a fixed order: notification or
        /// inventory text, reviewed claim count, property decision phrase, overdue days, then the
        /// scaled outstanding amount. The first two come from stored JSON on the first
        /// DebtorReportData row when present, otherwise from live queries.
        /// </summary>
        private string BuildDecisionSummary()
        {
            System.Text.StringBuilder strb = new System.Text.StringBuilder();
            string reportDataWorkJSON = string.Empty;
            // -1 means no count is known. In that case nothing is printed between the bTO() and
            // bTo() fragments.
            int totalReviewedClaim = -1;
            string strProp = StringTable.bHB();
            string declaredProperties = string.Empty;
            string includeProperty = string.Empty;
            string refuseProperty = string.Empty;
            // Divisor for the outstanding amount, paired with the strProp format. It stays 1000
            // with bHB() unless the condition below sets it to 1 with BQa(). For example, 2500000
            // becomes 2500 formatted by bHB(), or stays 2500000 formatted by BQa().
            int koef = 1000;
            int estimatedValuePropertyAmount = -1;
            // This variable holds the result of GetOverdueDays, not a property value. It is
            // printed as the day count and passed to FormatDueDate.
            estimatedValuePropertyAmount = this.GetOverdueDays();
            double noHouseOwned = this.GetAmountOutstanding();
            // The unscaled branch is taken when ownership is not joint and UseAntialiasing is off,
            // or when ownership is joint and UseHighContrast is off. In every other case the
            // amount is divided by 1000.
            if ((!RecordHelper.IsJointOwnershipInDb(this.GetPrimaryGuid())
                && !AppConfig.Instance().UseAntialiasing)
                || (RecordHelper.IsJointOwnershipInDb(this.GetPrimaryGuid())
                && !AppConfig.Instance().UseHighContrast))
            {
                koef = 1;
                strProp = StringTable.BQa();
            }
            // The stored JSON path needs column 49 set and a non-empty ReportDataJSON on row 0.
            // Row 0 is read directly, so DebtorReportData must contain at least one row.
            if (!this.Loans().DebtorReportData[0].IsColumn49Null()
                && !string.IsNullOrEmpty(this.Loans().DebtorReportData[0].ReportDataJSON))
            {
                reportDataWorkJSON = this.Loans().DebtorReportData[0].ReportDataJSON;
                var jsSerializer = new JavaScriptSerializer();
                // TotalReviewedClaim arrives as a string. It is converted to an integer only when
                // non-empty, so a missing value leaves the -1 sentinel.
                var regData = jsSerializer.Deserialize<RegistryReportDataForBD>(reportDataWorkJSON);
                if (!string.IsNullOrEmpty(regData.TotalReviewedClaim))
                {
                    totalReviewedClaim = Conversions.ToInteger(regData.TotalReviewedClaim);
                }
                if (!string.IsNullOrEmpty(regData.NotificationCreditorsText))
                {
                    // Control characters are removed from the deserialized field in place, before
                    // the text is written into the paragraph.
                    TextUtils.RemoveControlCharacters(ref regData.NotificationCreditorsText);
                }
                // The notification text is passed as a format argument, so braces in it are
                // written as they are.
                strb.AppendFormat(string.Concat(StringTable.bTN(), "{0}", StringTable.bTn()), regData.NotificationCreditorsText);
                strb.AppendFormat(StringTable.bTO() + (totalReviewedClaim > -1 ? totalReviewedClaim.ToString() : string.Empty) + StringTable.bTo());

                // These three strings are used only by FormatPluralPhrase below. On the live path
                // they stay empty.
                declaredProperties = regData.DeclaredAndReviewed;
                includeProperty = regData.DecisionsWereMadeToInclude;
                refuseProperty = regData.DecisionToRefuse;
            }
            else
            {
                // The live path counts reviewed claims as of the current moment through
                // AmountQueries.
                totalReviewedClaim = AmountQueries.CountByDateThroughService(this.abjx, DateTime.Now);
                string inventoryDescription = string.Empty;
                // An inventory description is produced only when the primary guid equals one of
                // these three enum guids. For any other guid, the bTN() and bTn() fragments are
                // written with nothing between them.
                if (RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.RegistryComment).Equals(this.GetPrimaryGuid())
                    || RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.PersonalProperty).Equals(this.GetPrimaryGuid())
                    || RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.RosreesterInquiryToConfirmAssets).Equals(this.GetPrimaryGuid()))
                {
                    inventoryDescription = this.FormatDueDate(estimatedValuePropertyAmount);
                }
                strb.AppendFormat(string.Concat(StringTable.bTN(), inventoryDescription, StringTable.bTn()));
                strb.AppendFormat(StringTable.bTO() + (totalReviewedClaim > -1 ? totalReviewedClaim.ToString() : string.Empty) + StringTable.bTo());
            }
            strb.AppendFormat(string.Concat(StringTable.bTP(),
                this.FormatPluralPhrase(declaredProperties, includeProperty, refuseProperty), StringTable.bTp()));
            // A day count of -1 or below falls back to the fixed bTR() text instead of a number.
            if (estimatedValuePropertyAmount > -1)
            {
                strb.AppendFormat(string.Concat(StringTable.bTQ(), estimatedValuePropertyAmount.ToString(), StringTable.bTq()));
            }
            else
            {
                strb.AppendFormat(StringTable.bTR());
            }
            string noHouseOwnedText = string.Empty;
            // An outstanding amount of -1 or below leaves the text empty. Otherwise the amount is
            // divided by koef and formatted with strProp.
            if (noHouseOwned > -1)
            {
                noHouseOwnedText = string.Format(strProp, (double)(noHouseOwned / koef));
            }
            strb.AppendFormat(string.Concat(StringTable.bTr(), noHouseOwnedText, StringTable.bTS()));
            return strb.ToString();
        }

        /// <summary>
        /// Produces a root element with two balance children, one for the main account and one for
        /// the special account. Each balance is the sum of posted rows up to abjr.GetTimestamp().
        /// </summary>
        protected string BuildBalanceXml()
        {
            AccountDataSet accounts = AccountRepository.LoadAccountDataOnConnection(this.abjx, null, null);
            Guid mainAccountId = default(Guid);
            Guid specialAccountId = default(Guid);
            // Accounts are identified by comparing Email with BBV() and BBv(), ignoring case. When
            // several rows match, the last one wins. When none match, the id stays Guid.Empty and
            // is still passed to the balance query.
            foreach (AccountDataSet.AccountRow account in accounts.Accounts.Rows)
            {
                if (account.Email.ToLower() == StringTable.BBV().ToLower())
                {
                    mainAccountId = account.AccountId;
                }
                else if (account.Email.ToLower() == StringTable.BBv().ToLower())
                {
                    specialAccountId = account.AccountId;
                }
            }
            System.Xml.XmlDocument xmlDoc = new System.Xml.XmlDocument();
            System.Xml.XmlNode rootNode = xmlDoc.CreateElement(StringTable.bTs());
            xmlDoc.AppendChild(rootNode);
            decimal balance = AccountRepository2.SumUpTo(AccountRepository2.LoadPostedRows(this.abjx, mainAccountId, true, null), abjr.GetTimestamp());
            System.Xml.XmlNode mainNode = xmlDoc.CreateElement(StringTable.bTT());
            mainNode.InnerText = CommonHelpers.DecimalToText(balance);
            rootNode.AppendChild(mainNode);
            balance = AccountRepository2.SumUpTo(AccountRepository2.LoadPostedRows(this.abjx, specialAccountId, true, null), abjr.GetTimestamp());
            System.Xml.XmlNode specialNode = xmlDoc.CreateElement(StringTable.bTt());
            specialNode.InnerText = CommonHelpers.DecimalToText(balance);
            rootNode.AppendChild(specialNode);
            return xmlDoc.InnerXml;
        }

        /// <summary>
        /// Returns reviewed fees minus expenses, and the result can be negative: fees of 500 and
        /// expenses of 320 give 180. isNewCalculation chooses between the helper-based path and the
        /// row-by-row path over the registry.
        /// </summary>
        protected double CalculateBalance(bool isNewCalculation = false)
        {
            CreditorRegistryDataSet propertyReport = AmountQueries.LoadByIdFiltered(this.abjx, false, null);
            double sumReview = 0;
            double sumExpenses = 0;
            System.Collections.Generic.List<Guid> auctionIds = new System.Collections.Generic.List<Guid>();
            if (isNewCalculation)
            {
                var Deps = new System.Collections.Generic.List<CreditorRegistryDataSet.CreditorRegistryRow>();
                // The helpers take running totals as ref decimals. Converting back to double after
                // each call lets AppendOverdueRows continue from the totals that
                // CollectPaymentGroups left, and Deps is passed through both calls.
                decimal review = new decimal(sumReview);
                decimal expenses = new decimal(sumExpenses);
                var tab = this.CollectPaymentGroups(propertyReport, ref Deps, ref review, ref expenses);
                sumExpenses = System.Convert.ToDouble(expenses);
                sumReview = System.Convert.ToDouble(review);
                var xs = tab;
                review = new decimal(sumReview);
                expenses = new decimal(sumExpenses);
                this.AppendOverdueRows(xs, ref Deps, ref review, ref expenses);
                sumExpenses = System.Convert.ToDouble(expenses);
                sumReview = System.Convert.ToDouble(review);
            }
            else
            {
                IEnumerable<CashFlow> tradeInfo = CashFlow.Load(DbConnectionManager.Connection, this.abjx);
                foreach (CreditorRegistryDataSet.CreditorRegistryRow item in propertyReport.Registries)
                {
                    // A registry row counts only when it is active, has no ordinal, serial, column
                    // 38 or column 41 value, and its StatusCode is outside 11–15.
                    if (item.IsActive && item.IsOrdinalNull() && item.IsSerialNull()
                        && item.IsColumn38Null() && item.IsColumn41Null()
                        && item.StatusCode != 11
                        && item.StatusCode != 12
                        && item.StatusCode != 13
                        && item.StatusCode != 14
                        && item.StatusCode != 15
                        )
                    {
                        // Rows with column 45 set add their fee once per SupplierId. Three such
                        // rows for one supplier with Fee2 of 100 each add 100, while rows without
                        // column 45 each add their own fee.
                        if (!item.IsColumn45Null())
                        {
                            if (!auctionIds.Contains(item.SupplierId))
                            {
                                auctionIds.Add(item.SupplierId);
                                sumReview += System.Convert.ToDouble(item.Fee2);
                            }
                        }
                        else
                        {
                            sumReview += System.Convert.ToDouble(item.Fee2);
                        }
                        // Expenses are loaded and added for every qualifying row, including rows
                        // whose fee was skipped as a repeat supplier. Each load goes into a fresh
                        // dataset as of the current time.
                        var propertyItemReport = new CreditorRegistryDataSet();
                        LedgerRepository.FillByGuidAndDate(item.Identifier, DateTime.Now, propertyItemReport, null);
                        sumExpenses += System.Convert.ToDouble(SumEligibleAmounts(propertyItemReport.Creditors, tradeInfo));
                    }
                }
            }
            return sumReview - sumExpenses;
        }

        /// <summary>
        /// Adds up Amount over the creditor rows. A row with a parent id is left out only when a
        /// matching cash flow exists and its negotiation did not succeed. Rows without a parent, or
        /// with no matching cash flow, are always counted.
        /// </summary>
        private static decimal SumEligibleAmounts(System.Collections.Generic.IEnumerable<CreditorRegistryDataSet.CreditorRow2> rows,
                IEnumerable<CashFlow> tradeInfo)
        {
            decimal result = 0;
            DeclarationFilter filter = null;
            foreach (var row in rows)
            {
                // Each row gets a new filter built from the previous one. MemberReference is set
                // before the MatchesMemberCode delegate is created from that same instance.
                filter = new DeclarationFilter(filter);
                filter.MemberReference = row;
                if (!row.IsParentIdNull())
                {
                    var trd = tradeInfo.FirstOrDefault(new Func<CashFlow, bool>(filter.MatchesMemberCode));
                    if (trd != null && !trd.NegotiationSuccess())
                    {
                        continue;
                    }
                }
                result += row.Amount;
            }

            return result;
        }

        /// <summary>
        /// Writes the contract number and the procedure kind as its integer value. Records[0] is
        /// read directly, so the lookup must return at least one record.
        /// </summary>
        protected string BuildOwnerXml()
        {
            System.Xml.XmlDocument xmlDoc = new System.Xml.XmlDocument();
            System.Xml.XmlNode ownerNode = xmlDoc.CreateElement(StringTable.bll());
            xmlDoc.AppendChild(ownerNode);
            System.Xml.XmlNode numberNode = xmlDoc.CreateElement(StringTable.Ks());
            numberNode.InnerText = this.GetContractNumber();
            ownerNode.AppendChild(numberNode);
            System.Xml.XmlNode kindNode = xmlDoc.CreateElement(StringTable.vy());
            RecordSet2.ProcedureTypeRecord record = RecordQueries.LoadByIdInTransaction(this.GetPrimaryGuid(), null, null).Records[0];
            // When the record has a parent, the kind is resolved from the parent's id. Otherwise
            // it is resolved from the primary guid itself.
            if (!record.IsParentIdNull())
            {
                kindNode.InnerText = Conversions.ToString((int)ProcedureService.FindKindById(record.ParentId));
            }
            else
            {
                kindNode.InnerText = Conversions.ToString((int)ProcedureService.FindKindById(this.GetPrimaryGuid()));
            }
            ownerNode.AppendChild(kindNode);
            return xmlDoc.InnerXml;
        }

        /// <summary>
        /// Filters Payments().Assets twice with the bTu() and bTV() expressions. Each subset is
        /// loaded into its own AssetNode, and each total is written as own value plus joint value
        /// using double.ToString.
        /// </summary>
        protected string BuildTotalsXml()
        {
            System.Xml.XmlDocument xmlDoc = new System.Xml.XmlDocument();
            System.Xml.XmlNode periodTag = xmlDoc.CreateElement(StringTable.bTU());
            xmlDoc.AppendChild(periodTag);

            DebtAccount assets = new DebtAccount();
            DebtAccount allAssetsOpen = new DebtAccount();
            // Select returns only the rows that match the filter expression. Merging them into a
            // fresh DebtAccount makes the node load just that subset.
            assets.Merge(this.Payments().Assets.Select(StringTable.bTu()));
            allAssetsOpen.Merge(this.Payments().Assets.Select(StringTable.bTV()));
            AssetNode assetsNode = new AssetNode(Guid.Empty, StringTable.bTv(), RecordHelper.AssetsType.Default, RecordHelper.PropertyCategory.General);
            AssetNode openNode = new AssetNode(Guid.Empty, StringTable.bTW(), RecordHelper.AssetsType.Default, RecordHelper.PropertyCategory.General);
            assetsNode.Load(assets);
            openNode.Load(allAssetsOpen);
            System.Xml.XmlNode assetsTotalNode = xmlDoc.CreateElement(StringTable.bTw());
            double total = assetsNode.OwnValue + assetsNode.JointValue;
            assetsTotalNode.InnerText = total.ToString();
            periodTag.AppendChild(assetsTotalNode);
            System.Xml.XmlNode openTotalNode = xmlDoc.CreateElement(StringTable.bTX());
            total = openNode.OwnValue + openNode.JointValue;
            openTotalNode.InnerText = total.ToString();
            periodTag.AppendChild(openTotalNode);

            return xmlDoc.InnerXml;
        }

        /// <summary>
        /// Returns five nodes in a fixed order: Primary, Secondary, Tertiary and General, each
        /// loaded with all payments, then Aggregate. The Aggregate node is not loaded itself and
        /// gets its contents from BuildChildren as child nodes. AddPropertyItems writes the groups
        /// in this order.
        /// </summary>
        private System.Collections.IList BuildEntityList()
        {
            System.Collections.IList nodes = new System.Collections.ArrayList();
            nodes.Add(new AssetNode(Guid.Empty, StringTable.bTx(), RecordHelper.AssetsType.Default, RecordHelper.PropertyCategory.Primary));
            nodes.Add(new AssetNode(Guid.Empty, StringTable.bTY(), RecordHelper.AssetsType.Default, RecordHelper.PropertyCategory.Secondary));
            nodes.Add(new AssetNode(Guid.Empty, StringTable.bTy(), RecordHelper.AssetsType.Default, RecordHelper.PropertyCategory.Tertiary));
            foreach (AssetNode node in nodes)
            {
                node.Load(this.Payments());
            }
            AssetNode generalNode = new AssetNode(Guid.Empty, StringTable.bTZ(), RecordHelper.AssetsType.Default, RecordHelper.PropertyCategory.General);
            generalNode.Load(this.Payments());
            nodes.Add(generalNode);
            AssetNode aggregateNode = new AssetNode(Guid.Empty, StringTable.bTz(), RecordHelper.AssetsType.Default, RecordHelper.PropertyCategory.Aggregate);
            foreach (AssetNode child in AssetNode.BuildChildren(this.abjx, this.Payments()))
            {
                aggregateNode.AddChild(child);
            }
            nodes.Add(aggregateNode);
            return nodes;
        }

        /// <summary>
        /// Adds one element per debtor row when ToXmlNode returns one, then a count of distinct
        /// Codes and a net value. Each row adds Balance and subtracts Interest, Ceiling and Limit
        /// when they are set. A row with Balance 1000, Interest 100, Ceiling 50 and no Limit adds
        /// 850. Two rows sharing a Code count once.
        /// </summary>
        protected string BuildSummaryXml()
        {
            System.Xml.XmlDocument xmlDoc = new System.Xml.XmlDocument();
            System.Xml.XmlNode propertyReportSquareMetersNode = xmlDoc.CreateElement(StringTable.bLO());
            xmlDoc.AppendChild(propertyReportSquareMetersNode);

            DebtorsDataSet dataTable = OrderDataAccess.FetchByKey(this.abjx);

            System.Collections.ArrayList listOfAssets = new System.Collections.ArrayList();
            double sumOfEstimatedValue = 0;
            foreach (DebtorsDataSet.DebtorsRow dr in dataTable.Debtors)
            {
                System.Xml.XmlNode assetItemNode = OrderDataAccess.ToXmlNode(dr, xmlDoc);
                if (assetItemNode != null)
                {
                    propertyReportSquareMetersNode.AppendChild(assetItemNode);
                }
                if (!listOfAssets.Contains(dr.Code))
                {
                    listOfAssets.Add(dr.Code);
                }
                sumOfEstimatedValue += dr.Balance;
                if (!dr.IsInterestNull())
                {
                    sumOfEstimatedValue -= dr.Interest;
                }
                if (!dr.IsCeilingNull())
                {
                    sumOfEstimatedValue -= dr.Ceiling;
                }
                if (!dr.IsLimitNull())
                {
                    sumOfEstimatedValue -= dr.Limit;
                }
            }
            System.Xml.XmlNode numberOfPropertyNode = xmlDoc.CreateElement(StringTable.btA());
            numberOfPropertyNode.InnerText = Conversions.ToString(listOfAssets.Count);
            propertyReportSquareMetersNode.AppendChild(numberOfPropertyNode);
            System.Xml.XmlNode sumOfEvaluationNode = xmlDoc.CreateElement(StringTable.bky());
            sumOfEvaluationNode.InnerText = CommonHelpers.DoubleToText(sumOfEstimatedValue);
            propertyReportSquareMetersNode.AppendChild(sumOfEvaluationNode);

            return xmlDoc.InnerXml;
        }

        /// <summary>
        /// FillDocumentDate may add account sections under the root and sets the two ref values.
        /// The report date is written as a long date string, and the establishment date stays empty
        /// when none is recorded.
        /// </summary>
        private string BuildDateXml()
        {
            System.Xml.XmlDocument xmlDoc = new System.Xml.XmlDocument();
            System.Xml.XmlNode propertyReportSquareMetersNode = xmlDoc.CreateElement(StringTable.bMh());
            xmlDoc.AppendChild(propertyReportSquareMetersNode);

            System.DateTime reportCreateDatetime = default(System.DateTime);
            string establishmentDateRHD = string.Empty;
            this.FillDocumentDate(ref xmlDoc, ref propertyReportSquareMetersNode, this.Loans(), ref reportCreateDatetime, ref establishmentDateRHD);
            System.Xml.XmlNode repCreDate = xmlDoc.CreateElement(StringTable.bta());
            repCreDate.InnerText = reportCreateDatetime.ToLongDateString();
            propertyReportSquareMetersNode.AppendChild(repCreDate);
            System.Xml.XmlNode estDateRHD = xmlDoc.CreateElement(StringTable.btB());
            estDateRHD.InnerText = establishmentDateRHD;
            propertyReportSquareMetersNode.AppendChild(estDateRHD);

            return xmlDoc.InnerXml;
        }

        /// <summary>
        /// Finds the history record set for the report owner. When there is none but an account id
        /// can be resolved, it creates a single record dated now. It then writes account sections
        /// from the ledger and sets the report and establishment dates from the first record.
        /// </summary>
        private void FillDocumentDate(ref System.Xml.XmlDocument xmlDoc,
            ref System.Xml.XmlNode propertyReportSquareMetersNode,
            ManagerProcedureDataSet member, ref System.DateTime reportCreateDatetime, ref string establishmentDateRHD)
        {
            ClaimRecordSet ограничениеДатыФормированияОтчета = null;
            Guid ореСправочникРасчетногоСчета = Guid.Empty;

            if (member != null && member.DebtorReportData.Count > 0)
            {
                // The lookup runs only when member is non-null and has at least one
                // DebtorReportData row. An account id is taken only when that lookup finds
                // nothing: PrimaryAccountId by default, or IdentifierValue5 when column 18 is set.
                ограничениеДатыФормированияОтчета = RecordRepository.LoadRecordFiltered(member.DebtorReportData[0].IdentifierValue4);
                if (ограничениеДатыФормированияОтчета.Records.Count == 0)
                {
                    ореСправочникРасчетногоСчета = member.DebtorReportData[0].PrimaryAccountId;
                    if (!member.DebtorReportData[0].IsColumn18Null())
                    {
                        ореСправочникРасчетногоСчета = member.DebtorReportData[0].IdentifierValue5;
                    }
                }
            }

            // A resolved account id replaces the empty loaded set with one new record dated now.
            // Its AccountId is empty, because ledger rows are then fetched by the resolved id and
            // not by the record's AccountId.
            if (ореСправочникРасчетногоСчета != Guid.Empty)
            {
                ограничениеДатыФормированияОтчета = new ClaimRecordSet();
                ClaimRecordSet.ClaimRecord CurHist = RecordRepository.CreateRecordRow(ограничениеДатыФормированияОтчета);
                CurHist.ReportDate = System.DateTime.Now;
                if (member != null && member.DebtorReportData.Count > 0)
                {
                    CurHist.OwnerId = member.DebtorReportData[0].IdentifierValue4;
                }
                else
                {
                    CurHist.OwnerId = Guid.Empty;
                }
                CurHist.ModifiedDate = System.DateTime.Now;
                CurHist.AccountId = Guid.Empty;
                ограничениеДатыФормированияОтчета.Records.AddClaimRecord(CurHist);
            }

            if (ограничениеДатыФормированияОтчета.Records.Count > 0)
            {
                ProcedureDataSet accountRows;
                // A loaded history record supplies the account through its AccountId. A created
                // record uses the resolved account id instead.
                if (ореСправочникРасчетногоСчета == Guid.Empty)
                {
                    accountRows = LedgerService.LoadSynced(ограничениеДатыФормированияОтчета.Records[0].AccountId, true);
                }
                else
                {
                    accountRows = LedgerService.GetRowsForKind(ореСправочникРасчетногоСчета);
                }

                // Three sections are written in order: every state-one row, every state-two row,
                // then only the first state-four row. Each section element is appended even when
                // it ends up with no children.
                System.Xml.XmlNode accountsTag = xmlDoc.CreateElement(StringTable.btb());
                foreach (ProcedureDataSet.ProcedureRow row in accountRows.Procedures.Cast<ProcedureDataSet.ProcedureRow>()
                    .Where(new Func<ProcedureDataSet.ProcedureRow, bool>(DelegateCache.Instance.IsStateOne)))
                {
                    // Rows that IsEmptyLedgerRow treats as empty are not written.
                    if (!IsEmptyLedgerRow(row) && row != null)
                    {
                        accountsTag.AppendChild(LedgerService.ToXmlNode(row, xmlDoc, StringTable.KU()));
                    }
                }
                propertyReportSquareMetersNode.AppendChild(accountsTag);

                accountsTag = xmlDoc.CreateElement(StringTable.btC());
                foreach (ProcedureDataSet.ProcedureRow row in accountRows.Procedures.Cast<ProcedureDataSet.ProcedureRow>()
                    .Where(new Func<ProcedureDataSet.ProcedureRow, bool>(DelegateCache.Instance.IsStateTwo)))
                {
                    if (!IsEmptyLedgerRow(row) && row != null)
                    {
                        accountsTag.AppendChild(LedgerService.ToXmlNode(row, xmlDoc, StringTable.KU()));
                    }
                }
                propertyReportSquareMetersNode.AppendChild(accountsTag);

                System.Xml.XmlNode accountTag = xmlDoc.CreateElement(StringTable.btc());
                ProcedureDataSet.ProcedureRow lastRow = accountRows.Procedures.Cast<ProcedureDataSet.ProcedureRow>()
                    .FirstOrDefault(new Func<ProcedureDataSet.ProcedureRow, bool>(DelegateCache.Instance.IsStateFour));
                if (lastRow != null)
                {
                    accountTag.AppendChild(LedgerService.ToXmlNode(lastRow, xmlDoc, StringTable.KU()));
                }
                propertyReportSquareMetersNode.AppendChild(accountTag);
            }

            // When no history record was found and no account id was resolved, Records is empty
            // and the report date is "now", as for the synthetic record above.
            if (ограничениеДатыФормированияОтчета.Records.Count == 0)
            {
                reportCreateDatetime = System.DateTime.Now;
                return;
            }
            // The established date is formatted in long form only when the record has one.
            // Otherwise establishmentDateRHD keeps the caller's value.
            reportCreateDatetime = ограничениеДатыФормированияОтчета.Records[0].ReportDate;
            if (!ограничениеДатыФормированияОтчета.Records[0].IsEstablishedDateNull())
            {
                establishmentDateRHD = CommonHelpers.FormatDate(ограничениеДатыФормированияОтчета.Records[0].EstablishedDate, CommonHelpers.DateMode.Long);
            }
        }

        /// <summary>
        /// A row counts as empty only while LedgerService.SuppressSync is on, and only when debit,
        /// credit and balance are zero, the row is not closed and the comment is empty. With
        /// SuppressSync off, every row is written.
        /// </summary>
        private static bool IsEmptyLedgerRow(ProcedureDataSet.ProcedureRow row)
        {
            return LedgerService.SuppressSync
                && row.Debit == decimal.Zero
                && row.Credit == decimal.Zero
                && row.Balance == decimal.Zero
                && !row.IsClosed
                && string.IsNullOrEmpty(row.Comment);
        }

        /// <summary>
        /// First writes one group element per node from BuildEntityList, named after the node's
        /// title, so each title must be a valid XML name. It then lists the children built from
        /// assets matching btE(), skipping any whose Id is in excludedIds.
        /// </summary>
        protected string AddPropertyItems(System.Collections.Generic.List<Guid> excludedIds)
        {
            System.Xml.XmlDocument xmlDoc = new System.Xml.XmlDocument();
            System.Xml.XmlElement rootElement = xmlDoc.CreateElement(StringTable.btD());
            xmlDoc.AppendChild(rootElement);
            foreach (AssetNode node in this.BuildEntityList())
            {
                System.Xml.XmlElement groupElement = xmlDoc.CreateElement(node.Title);
                this.AppendAmountNodes(xmlDoc, groupElement, node);
                rootElement.AppendChild(groupElement);
            }
            System.Xml.XmlElement listElement = xmlDoc.CreateElement(StringTable.btd());
            DebtAccount assets = new DebtAccount();
            assets.Merge(this.Payments().Assets.Select(StringTable.btE()));
            foreach (AssetNode node in AssetNode.BuildChildren(this.abjx, assets))
            {
                if (!excludedIds.Contains(node.Id))
                {
                    System.Xml.XmlNode itemNode = this.BuildNodeElement(xmlDoc, node);
                    System.Xml.XmlElement childrenElement = xmlDoc.CreateElement(StringTable.bte());
                    // Only one level of children is written. The children element is attached only
                    // when it has at least one entry.
                    foreach (AssetNode child in node.Children())
                    {
                        System.Xml.XmlNode childNode = this.BuildNodeElement(xmlDoc, child);
                        childrenElement.AppendChild(childNode);
                    }
                    if (childrenElement.ChildNodes.Count > 0)
                    {
                        itemNode.AppendChild(childrenElement);
                    }
                    listElement.AppendChild(itemNode);
                }
            }
            rootElement.AppendChild(listElement);
            return xmlDoc.InnerXml;
        }

        /// <summary>
        /// The title is stored in the Ks() attribute here rather than used as the element name, so
        /// this part does not require the title to be a valid XML name.
        /// </summary>
        private System.Xml.XmlElement BuildNodeElement(System.Xml.XmlDocument xmlDoc, AssetNode node)
        {
            System.Xml.XmlElement element = xmlDoc.CreateElement(StringTable.btF());
            System.Xml.XmlAttribute nameAttribute = xmlDoc.CreateAttribute(StringTable.Ks());
            nameAttribute.InnerText = node.Title;
            element.Attributes.Append(nameAttribute);
            this.AppendAmountNodes(xmlDoc, element, node);
            return element;
        }

        /// <summary>
        /// Writes five measures in a fixed order: count, area, cost, market value and balance
        /// value. Counts are cast to double, and each measure has its own format, with the three
        /// money measures sharing CachedString943().
        /// </summary>
        private void AppendAmountNodes(System.Xml.XmlDocument xmlDoc, System.Xml.XmlElement element, AssetNode node)
        {
            element.AppendChild(this.CreateAmountElement(StringTable.bTU(), (double)node.OwnCount(), (double)node.JointCount(), StringTable.ao(), xmlDoc));
            element.AppendChild(this.CreateAmountElement(StringTable.btf(), node.OwnArea(), node.JointArea(), StringTable.btG(), xmlDoc));
            element.AppendChild(this.CreateAmountElement(StringTable.btg(), node.OwnCost(), node.JointCost(), StringTable.CachedString943(), xmlDoc));
            element.AppendChild(this.CreateAmountElement(StringTable.btH(), node.OwnMarketValue(), node.JointMarketValue(), StringTable.CachedString943(), xmlDoc));
            element.AppendChild(this.CreateAmountElement(StringTable.bth(), node.OwnBalanceValue(), node.JointBalanceValue(), StringTable.CachedString943(), xmlDoc));
        }

        /// <summary>
        /// Stores the own and joint values as the btI() and bti() attributes and their sum as the
        /// element text, all formatted the same way. For own 1.5 and joint 2, the text is 3.5 in
        /// that format. Each attribute is set through the name it was just appended under.
        /// </summary>
        private System.Xml.XmlElement CreateAmountElement(string name, double ownValue, double jointValue, string format, System.Xml.XmlDocument xmlDoc)
        {
            System.Xml.XmlElement element = xmlDoc.CreateElement(name);
            element.Attributes.Append(xmlDoc.CreateAttribute(StringTable.btI()));
            element.Attributes[StringTable.btI()].InnerText = ownValue.ToString(format);
            element.Attributes.Append(xmlDoc.CreateAttribute(StringTable.bti()));
            element.Attributes[StringTable.bti()].InnerText = jointValue.ToString(format);
            element.InnerText = (ownValue + jointValue).ToString(format);
            return element;
        }

        /// <summary>
        /// Uses the latest value computed for the row's IdentifierValue4 and returns it as text.
        /// </summary>
        protected string GetIdentifierText(ManagerProcedureDataSet.ManagerProcedureRow row)
        {
            return RecordRepository2.ComputeLatestValue(row.IdentifierValue4).ToString();
        }
    }
}

#pragma warning restore 1591
