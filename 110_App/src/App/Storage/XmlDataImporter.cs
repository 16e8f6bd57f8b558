/*
 * Loads case data from an XML fragment into a CaseBundle, gives the imported rows fresh
 * identifiers or matches them to records already in the database, and writes the result inside a
 * caller-supplied transaction. LoadDocument walks the top-level elements. ReadElement sends
 * container elements to ReadTableElement, which descends only when the matching FlagSet option is
 * on, and sends row elements to ReadRow, which builds one typed row per element. MergeIntoDatabase
 * must run next: it rewrites ids section by section and records each old id against its surviving
 * row in the bundle's dictionaries, so later sections can re-point their foreign keys through
 * entries filled by earlier ones. PersistTables then saves the tables in a fixed order. After that
 * it reads the old ids from a second bundle, original, to restore links between imported rows that
 * were cleared during the merge, and saves those tables again.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;
using System.Xml;
using GARTARO.EFRSB.DB.DAO;
using GARTARO.EFRSB.DB.Datasets;
using App.Appointments;
using App.Data4;
using App.Resources;
using CreditorRegistry;
using DataSync;
using Microsoft.VisualBasic.CompilerServices;
using PersonalPropertyReports;
using OBVEVO.Domain.Declension;

namespace App.Storage
{
    /// <summary>
    /// Exposed to COM. It holds no fields, so every method works only on the CaseBundle and FlagSet
    /// passed in. The expected sequence is LoadDocument, then MergeIntoDatabase, then
    /// PersistTables.
    /// </summary>
    [ComVisible(true)]
    public class XmlDataImporter
    {

        // Методы
        private static string BuildMergeNote(BankContactCollection.ContactRow entry)
        {
            // Builds the text that MergeIntoDatabase writes into an imported contact's e column
            // when FlagOne is set and the contact matched a stored one; entry is the stored row.
            // The first line is a timestamp. Each field then follows on its own line, but only
            // when its paired check on entry returns false, so fields that fail their check leave
            // no line behind. Fixed headings and blank lines split the note into groups.
            StringBuilder builder = new StringBuilder();
            // DateTime.Now.ToString() uses the current culture's format, so the timestamp text
            // differs between machines with different regional settings.
            builder.AppendFormat(StringTable.BCd(), DateTime.Now.ToString());
            if (!entry.ap())
            {
                builder.AppendLine().AppendFormat(StringTable.BCE(), entry.h);
            }
            if (!entry.aq())
            {
                builder.AppendLine().AppendFormat(StringTable.BCe(), entry.I);
            }
            if (!entry.Bt())
            {
                builder.AppendLine().AppendFormat(StringTable.BCF(), entry.w);
            }
            if (!entry.ar())
            {
                builder.AppendLine().AppendFormat(StringTable.BCf(), entry.i);
            }
            if (!entry.@as())
            {
                builder.AppendLine().AppendFormat(StringTable.BCG(), entry.J);
            }
            if (!entry.Ba())
            {
                builder.AppendLine().AppendFormat(StringTable.aZx(), entry.N);
            }
            // Two AppendLine calls leave one blank line before the heading, which is written with
            // no arguments. The heading appears even when none of the five fields below it are
            // written.
            builder.AppendLine().AppendLine().AppendFormat(StringTable.BCg());
            if (!entry.ak())
            {
                // This group and the one after the next heading use the same five format strings
                // (BCH, BCh, BCI, BCi, BCJ), so both groups carry the same labels for different
                // fields: F, Z, f, G, g here and S, z, s, T, X below.
                builder.AppendLine().AppendFormat(StringTable.BCH(), entry.F);
            }
            if (!entry.By())
            {
                builder.AppendLine().AppendFormat(StringTable.BCh(), entry.Z);
            }
            if (!entry.al())
            {
                builder.AppendLine().AppendFormat(StringTable.BCI(), entry.f);
            }
            if (!entry.am())
            {
                builder.AppendLine().AppendFormat(StringTable.BCi(), entry.G);
            }
            if (!entry.an())
            {
                builder.AppendLine().AppendFormat(StringTable.BCJ(), entry.g);
            }
            builder.AppendLine().AppendLine().AppendFormat(StringTable.BCj());
            if (!entry.Bk())
            {
                builder.AppendLine().AppendFormat(StringTable.BCH(), entry.S);
            }
            if (!entry.Bz())
            {
                builder.AppendLine().AppendFormat(StringTable.BCh(), entry.z);
            }
            if (!entry.Bl())
            {
                builder.AppendLine().AppendFormat(StringTable.BCI(), entry.s);
            }
            if (!entry.Bm())
            {
                builder.AppendLine().AppendFormat(StringTable.BCi(), entry.T);
            }
            if (!entry.Bu())
            {
                builder.AppendLine().AppendFormat(StringTable.BCJ(), entry.X);
            }
            // The blank separator line is added only when at least one of the five fields in this
            // group will be written, so an empty group adds no stray blank line. For example, if
            // only the Bn check returns false, the note gets one blank line and then the single
            // line for t.
            if ((!entry.ao() || !entry.ag()) || !entry.Bn() || !entry.ah() || !entry.ai())
            {
                builder.AppendLine();
                if (!entry.ao())
                {
                    builder.AppendLine().AppendFormat(StringTable.BCK(), entry.H);
                }
                if (!entry.ag())
                {
                    builder.AppendLine().AppendFormat(StringTable.BCk(), entry.D);
                }
                if (!entry.Bn())
                {
                    builder.AppendLine().AppendFormat(StringTable.BCL(), entry.t);
                }
                if (!entry.ah())
                {
                    builder.AppendLine().AppendFormat(StringTable.BCl(), entry.d);
                }
                if (!entry.ai())
                {
                    builder.AppendLine().AppendFormat(StringTable.BCM(), entry.E);
                }
            }
            // This is the same guard for the next group of five fields (j, p, K, k, L). Its blank
            // line appears only if at least one of them is printed.
            if ((!entry.at() || !entry.Bf()) || !entry.au() || !entry.av() || !entry.aw())
            {
                builder.AppendLine();
                if (!entry.at())
                {
                    builder.AppendLine().AppendFormat(StringTable.BCm(), entry.j);
                }
                if (!entry.Bf())
                {
                    builder.AppendLine().AppendFormat(StringTable.BCN(), entry.p);
                }
                if (!entry.au())
                {
                    builder.AppendLine().AppendFormat(StringTable.BCn(), entry.K);
                }
                if (!entry.av())
                {
                    builder.AppendLine().AppendFormat(StringTable.BCO(), entry.k);
                }
                if (!entry.aw())
                {
                    builder.AppendLine().AppendFormat(StringTable.BCo(), entry.L);
                }
            }
            if (!entry.Bi())
            {
                // Each of the last two fields gets its own preceding blank line, so R and e each
                // stand apart as one-line paragraphs when present.
                builder.AppendLine().AppendLine().AppendFormat(StringTable.BCP(), entry.R);
            }
            if (!entry.aj())
            {
                builder.AppendLine().AppendLine().AppendFormat(StringTable.BCp(), entry.e);
            }
            return builder.ToString();
        }

        /// <summary>
        /// Entry point for one element: LoadDocument calls it for each non-empty top-level element,
        /// and ReadChildren calls it for each nested one. Names found in
        /// XmlTableHelper.TableNames() are treated as table containers. Every other name is taken
        /// as a single row, and ReadRow decides which table, if any, it belongs to.
        /// </summary>
        public static void ReadElement(XmlReader reader, CaseBundle data, FlagSet flags)
        {
            bool flag = XmlTableHelper.TableNames().Contains(reader.Name);
            if (flag)
            {
                XmlDataImporter.ReadTableElement(reader, data, flags);
            }
            else
            {
                XmlDataImporter.ReadRow(reader, data, flags);
            }
        }

        private static void ReadChildren(XmlReader reader, CaseBundle data, FlagSet flags)
        {
            // The loop runs while the next content node is a start tag. IsStartElement first skips
            // whitespace, comments and processing instructions, so the loop ends at the parent's
            // end tag or at any text node. Empty elements such as <Row/> are stepped over because
            // they hold nothing to read.
            while (reader.Read() && reader.IsStartElement())
            {
                bool flag = !reader.IsEmptyElement;
                if (flag)
                {
                    XmlDataImporter.ReadElement(reader, data, flags);
                }
            }
        }

        /// <summary>
        /// Descends into a container's children only when its name is known and its gate is open.
        /// An unknown name, or a closed gate, reads nothing and leaves the reader on the
        /// container's start tag. At top level, the Skip in LoadDocument then passes over the whole
        /// container. ReadRow checks the same flags again for individual row names.
        /// </summary>
        public static void ReadTableElement(XmlReader reader, CaseBundle data, FlagSet flags)
        {
            string name = reader.Name;
            bool flag;
            // These ten container names need no flag, and their rows are always read. Comparisons
            // use Operators.CompareString with textCompare false, which is an ordinal,
            // case-sensitive match in which a null string equals an empty one.
            if (Operators.CompareString(name, StringTable.BBx(), false) == 0
                || Operators.CompareString(name, StringTable.BBY(), false) == 0
                || Operators.CompareString(name, StringTable.BBy(), false) == 0
                || Operators.CompareString(name, StringTable.BBZ(), false) == 0
                || Operators.CompareString(name, StringTable.BBz(), false) == 0
                || Operators.CompareString(name, StringTable.Bba(), false) == 0
                || Operators.CompareString(name, StringTable.BbA(), false) == 0
                || Operators.CompareString(name, StringTable.Bbb(), false) == 0
                || Operators.CompareString(name, StringTable.BbI(), false) == 0
                || Operators.CompareString(name, StringTable.Bbi(), false) == 0)
            {
                XmlDataImporter.ReadChildren(reader, data, flags);
            }
            else if (Operators.CompareString(name, StringTable.BbE(), false) == 0
                || Operators.CompareString(name, StringTable.Bbe(), false) == 0
                || Operators.CompareString(name, StringTable.BbF(), false) == 0)
            {
                // These three containers are opened only with FlagSeven, the same flag that
                // ReadRow requires for account and transaction rows.
                flag = flags.FlagSeven();
                if (flag)
                {
                    XmlDataImporter.ReadChildren(reader, data, flags);
                }
            }
            else if (Operators.CompareString(name, StringTable.BbC(), false) == 0
                || Operators.CompareString(name, StringTable.Bbc(), false) == 0
                || Operators.CompareString(name, StringTable.BbD(), false) == 0
                || Operators.CompareString(name, StringTable.Bbd(), false) == 0)
            {
                // These four containers are opened only with FlagSix.
                flag = flags.FlagSix();
                if (flag)
                {
                    XmlDataImporter.ReadChildren(reader, data, flags);
                }
            }
            else if (Operators.CompareString(name, StringTable.Bbf(), false) == 0
                || Operators.CompareString(name, StringTable.BbG(), false) == 0
                || Operators.CompareString(name, StringTable.Bbg(), false) == 0
                || Operators.CompareString(name, StringTable.Bbh(), false) == 0
                || Operators.CompareString(name, StringTable.BbH(), false) == 0)
            {
                // These five containers are opened only with FlagEight, matching the gate on the
                // incoming mail, mail-out, change and expense rows in ReadRow.
                flag = flags.FlagEight();
                if (flag)
                {
                    XmlDataImporter.ReadChildren(reader, data, flags);
                }
            }
            else if (Operators.CompareString(name, StringTable.BbB(), false) == 0)
            {
                // This one container needs both FlagSix and FlagThree, the same pair that ReadRow
                // requires for the StringTable.aUD() row name and that MergeIntoDatabase requires
                // before touching debt rows.
                flag = flags.FlagSix() && flags.FlagThree();
                if (flag)
                {
                    XmlDataImporter.ReadChildren(reader, data, flags);
                }
            }
        }

        /// <summary>
        /// Maps one row element to a table by comparing the element name with each table's
        /// TableName, or with a fixed name from StringTable, in a fixed order where the first match
        /// wins. It creates a row of that table's type, lets XmlTableHelper copy the element's
        /// values into the columns, and adds the row. Optional tables accept rows only when their
        /// FlagSet option is on. A name that matches nothing, or a row whose gate is closed, is
        /// left unread.
        /// </summary>
        private static void ReadRow(XmlReader reader, CaseBundle data, FlagSet flags)
        {
            string name = reader.Name;
            bool flag = Operators.CompareString(name, data.DemandData().A.TableName, false) == 0;
            if (flag)
            {
                // The procedure row is created by the table's own method instead of NewRow(), and
                // it is filled by ReadEntityFields, which receives the whole dataset rather than
                // just the column collection.
                ManagerProcedureDataSet.ManagerProcedureRow procedureRow = data.DemandData().A.aW();
                XmlTableHelper.ReadEntityFields(reader, data.DemandData(), procedureRow);
                // Without FlagTwo, column 23 is set to null before the row is added, so whatever
                // the file held there is dropped. The contact, transaction, item-list and debtors
                // rows below follow the same FlagTwo pattern, each with its own clearing call.
                flag = !flags.FlagTwo();
                if (flag)
                {
                    procedureRow.SetColumn23ToNull();
                }
                data.DemandData().A.A(procedureRow);
            }
            else if (Operators.CompareString(name, data.ClaimData().A.TableName, false) == 0)
            {
                DebtorTable.DebtorRow debtorRow = (DebtorTable.DebtorRow)data.ClaimData().A.NewRow();
                XmlTableHelper.ReadRowColumns(reader, data.ClaimData().A.Columns, debtorRow);
                data.ClaimData().A.A(debtorRow);
            }
            else if (Operators.CompareString(name, StringTable.Bbk(), false) == 0)
            {
                // ReadDeclensionFio reports the owning id through the ref parameter. The pair is
                // kept only when that id is non-empty and an info object came back. PersistTables
                // later stores these entries under that id.
                Guid guid = Guid.Empty;
                DeclensionFIOInfo declensionFIOInfo = XmlTableHelper.ReadDeclensionFio(reader, ref guid);
                flag = !(guid == Guid.Empty);
                if (flag)
                {
                    flag = declensionFIOInfo != null;
                    if (flag)
                    {
                        data.DeclensionInfos().Add(guid, declensionFIOInfo);
                    }
                }
            }
            else if (Operators.CompareString(name, data.ArbitrationData().TeamTable.TableName, false) == 0)
            {
                ManagerProcedureTeamDataSet.TeamRow teamRow = (ManagerProcedureTeamDataSet.TeamRow)data.ArbitrationData().TeamTable.NewRow();
                XmlTableHelper.ReadRowColumns(reader, data.ArbitrationData().TeamTable.Columns, teamRow);
                data.ArbitrationData().TeamTable.A(teamRow);
            }
            else if (Operators.CompareString(name, data.ReportData().A.TableName, false) == 0)
            {
                ReportDataSet.ClaimantRow claimantRow = (ReportDataSet.ClaimantRow)data.ReportData().A.NewRow();
                XmlTableHelper.ReadRowColumns(reader, data.ReportData().A.Columns, claimantRow);
                data.ReportData().A.A(claimantRow);
            }
            else if (Operators.CompareString(name, data.NoticeData().A.TableName, false) == 0)
            {
                AccountSet.AccountEntry accountEntry = (AccountSet.AccountEntry)data.NoticeData().A.NewRow();
                XmlTableHelper.ReadRowColumns(reader, data.NoticeData().A.Columns, accountEntry);
                data.NoticeData().A.A(accountEntry);
            }
            else if (Operators.CompareString(name, data.InvoiceData().A.TableName, false) == 0)
            {
                BankContactCollection.ContactRow contactRow = data.InvoiceData().A.aD();
                XmlTableHelper.ReadRowColumns(reader, data.InvoiceData().A.Columns, contactRow);
                flag = !flags.FlagTwo();
                if (flag)
                {
                    contactRow.aK();
                }
                data.InvoiceData().A.A(contactRow);
            }
            else if (Operators.CompareString(name, data.DebtData().A.TableName, false) == 0)
            {
                ProcedureDataSet.ReferenceRow referenceRow = (ProcedureDataSet.ReferenceRow)data.DebtData().A.NewRow();
                XmlTableHelper.ReadRowColumns(reader, data.DebtData().A.Columns, referenceRow);
                data.DebtData().A.A(referenceRow);
            }
            else if (Operators.CompareString(name, data.LotData().A.TableName, false) == 0)
            {
                ManagerTable.ManagerRow managerRow = (ManagerTable.ManagerRow)data.LotData().A.NewRow();
                XmlTableHelper.ReadRowColumns(reader, data.LotData().A.Columns, managerRow);
                data.LotData().A.A(managerRow);
            }
            else if (Operators.CompareString(name, data.PaymentData().Groups.TableName, false) == 0)
            {
                AccountDataSet.GroupRow groupRow = (AccountDataSet.GroupRow)data.PaymentData().Groups.NewRow();
                XmlTableHelper.ReadRowColumns(reader, data.PaymentData().Groups.Columns, groupRow);
                data.PaymentData().Groups.A(groupRow);
            }
            else if (Operators.CompareString(name, data.PaymentData().Accounts.TableName, false) == 0)
            {
                // Accounts are read only with FlagSeven. MergeIntoDatabase and PersistTables rely
                // on this: with FlagSeven off, the Accounts and Transactions tables stay empty, so
                // every lookup of a transaction by its old id finds nothing.
                if (flags.FlagSeven())
                {
                    AccountDataSet.AccountRow accountRow = (AccountDataSet.AccountRow)data.PaymentData().Accounts.NewRow();
                    XmlTableHelper.ReadRowColumns(reader, data.PaymentData().Accounts.Columns, accountRow);
                    data.PaymentData().Accounts.A(accountRow);
                }
            }
            else if (Operators.CompareString(name, data.PaymentData().Transactions.TableName, false) == 0)
            {
                if (flags.FlagSeven())
                {
                    AccountDataSet.TransactionRow transactionRow = data.PaymentData().Transactions.T();
                    XmlTableHelper.ReadRowColumns(reader, data.PaymentData().Transactions.Columns, transactionRow);
                    flag = !flags.FlagTwo();
                    if (flag)
                    {
                        transactionRow.x();
                    }
                    data.PaymentData().Transactions.A(transactionRow);
                }
            }
            else if (Operators.CompareString(name, data.CreditorData().A.TableName, false) == 0)
            {
                if (flags.FlagFour())
                {
                    CreditorRegistryDataSet.CreditorRow creditorRow = (CreditorRegistryDataSet.CreditorRow)data.CreditorData().A.NewRow();
                    XmlTableHelper.ReadRowColumns(reader, data.CreditorData().A.Columns, creditorRow);
                    data.CreditorData().A.A(creditorRow);
                }
            }
            else if (Operators.CompareString(name, StringTable.BCD(), false) == 0)
            {
                // A second element name feeds the same creditor table as the row above, but it is
                // gated by FlagThree instead of FlagFour. With both flags set, rows of both names
                // end up in one table.
                if (flags.FlagThree())
                {
                    CreditorRegistryDataSet.CreditorRow creditorRow2 = (CreditorRegistryDataSet.CreditorRow)data.CreditorData().A.NewRow();
                    XmlTableHelper.ReadRowColumns(reader, data.CreditorData().A.Columns, creditorRow2);
                    data.CreditorData().A.A(creditorRow2);
                }
            }
            else if (Operators.CompareString(name, data.CreditorData().a.TableName, false) == 0)
            {
                // Registry rows, and the row type below them, are read when either FlagFour or
                // FlagThree is set. The later sections of MergeIntoDatabase that resolve links
                // through these registry rows use the same either-flag condition.
                if (flags.FlagFour() || flags.FlagThree())
                {
                    CreditorRegistryDataSet.CreditorRegistryRow registryRow = (CreditorRegistryDataSet.CreditorRegistryRow)data.CreditorData().a.NewRow();
                    XmlTableHelper.ReadRowColumns(reader, data.CreditorData().a.Columns, registryRow);
                    data.CreditorData().a.A(registryRow);
                }
            }
            else if (Operators.CompareString(name, data.CreditorData().B.TableName, false) == 0)
            {
                if (flags.FlagFour() || flags.FlagThree())
                {
                    CreditorRegistryDataSet.CreditorRow2 creditorRow3 = (CreditorRegistryDataSet.CreditorRow2)data.CreditorData().B.NewRow();
                    XmlTableHelper.ReadRowColumns(reader, data.CreditorData().B.Columns, creditorRow3);
                    data.CreditorData().B.A(creditorRow3);
                }
            }
            else if (Operators.CompareString(name, data.CreditorData().b.TableName, false) == 0)
            {
                // Creditor account rows and the note rows that follow are read only with FlagFour.
                // With FlagThree alone, MergeIntoDatabase skips them and PersistTables finds no
                // added hearing rows to insert.
                if (flags.FlagFour())
                {
                    CreditorRegistryDataSet.CreditorAccountRow creditorAccountRow = (CreditorRegistryDataSet.CreditorAccountRow)data.CreditorData().b.NewRow();
                    XmlTableHelper.ReadRowColumns(reader, data.CreditorData().b.Columns, creditorAccountRow);
                    data.CreditorData().b.A(creditorAccountRow);
                }
            }
            else if (Operators.CompareString(name, data.HearingData().A.TableName, false) == 0)
            {
                if (flags.FlagFour())
                {
                    CreditorRegistry.h.NoteRow noteRow = (CreditorRegistry.h.NoteRow)data.HearingData().A.NewRow();
                    XmlTableHelper.ReadRowColumns(reader, data.HearingData().A.Columns, noteRow);
                    data.HearingData().A.A(noteRow);
                }
            }
            else if (Operators.CompareString(name, data.TradeData().A.TableName, false) == 0)
            {
                if (flags.FlagSix())
                {
                    ItemGroup.AssetCategoryRow categoryRow = (ItemGroup.AssetCategoryRow)data.TradeData().A.NewRow();
                    XmlTableHelper.ReadRowColumns(reader, data.TradeData().A.Columns, categoryRow);
                    data.TradeData().A.A(categoryRow);
                }
            }
            else if (Operators.CompareString(name, data.ManagerData().A.TableName, false) == 0)
            {
                if (flags.FlagSix())
                {
                    DebtAccount.ItemListRow itemRow = data.ManagerData().A.aG();
                    XmlTableHelper.ReadRowColumns(reader, data.ManagerData().A.Columns, itemRow);
                    flag = !flags.FlagTwo();
                    if (flag)
                    {
                        itemRow.aR();
                    }
                    data.ManagerData().A.A(itemRow);
                }
            }
            else if (Operators.CompareString(name, data.OrderData().Debtors.TableName, false) == 0)
            {
                if (flags.FlagSix())
                {
                    DebtorsDataSet.DebtorsRow debtorsRow = data.OrderData().Debtors.aE();
                    XmlTableHelper.ReadRowColumns(reader, data.OrderData().Debtors.Columns, debtorsRow);
                    flag = !flags.FlagTwo();
                    if (flag)
                    {
                        debtorsRow.SetCityNull();
                    }
                    data.OrderData().Debtors.A(debtorsRow);
                }
            }
            else if (Operators.CompareString(name, data.SessionData().A.TableName, false) == 0)
            {
                if (flags.FlagFive())
                {
                    RecordSet3.RecordRow recordRow = (RecordSet3.RecordRow)data.SessionData().A.NewRow();
                    XmlTableHelper.ReadRowColumns(reader, data.SessionData().A.Columns, recordRow);
                    data.SessionData().A.A(recordRow);
                }
            }
            else if (Operators.CompareString(name, data.CourtData().A.TableName, false) == 0)
            {
                if (flags.FlagFive())
                {
                    LedgerTable.LedgerRow ledgerRow = (LedgerTable.LedgerRow)data.CourtData().A.NewRow();
                    XmlTableHelper.ReadRowColumns(reader, data.CourtData().A.Columns, ledgerRow);
                    data.CourtData().A.A(ledgerRow);
                }
            }
            else if (Operators.CompareString(name, data.BankData().A.TableName, false) == 0)
            {
                if (flags.FlagEight())
                {
                    IncomingMailDataSet.IncomingMailRow incomingRow = (IncomingMailDataSet.IncomingMailRow)data.BankData().A.NewRow();
                    XmlTableHelper.ReadRowColumns(reader, data.BankData().A.Columns, incomingRow);
                    data.BankData().A.A(incomingRow);
                }
            }
            else if (Operators.CompareString(name, data.ContractData().MailOutTable.TableName, false) == 0)
            {
                if (flags.FlagEight())
                {
                    MailOutDataSet.MailOutRow mailOutRow = (MailOutDataSet.MailOutRow)data.ContractData().MailOutTable.NewRow();
                    XmlTableHelper.ReadRowColumns(reader, data.ContractData().MailOutTable.Columns, mailOutRow);
                    data.ContractData().MailOutTable.AddRow(mailOutRow);
                }
            }
            else if (Operators.CompareString(name, data.CollateralData().A.TableName, false) == 0)
            {
                if (flags.FlagEight())
                {
                    ChangeSet.ChangeRow changeRow = (ChangeSet.ChangeRow)data.CollateralData().A.NewRow();
                    XmlTableHelper.ReadRowColumns(reader, data.CollateralData().A.Columns, changeRow);
                    data.CollateralData().A.A(changeRow);
                }
            }
            else if (Operators.CompareString(name, data.VehicleData().A.TableName, false) == 0)
            {
                if (flags.FlagEight())
                {
                    CreditorRegistry.V.ExpenseRow expenseRow = (CreditorRegistry.V.ExpenseRow)data.VehicleData().A.NewRow();
                    XmlTableHelper.ReadRowColumns(reader, data.VehicleData().A.Columns, expenseRow);
                    data.VehicleData().A.A(expenseRow);
                }
            }
            else if (Operators.CompareString(name, StringTable.aUD(), false) == 0)
            {
                // Debt rows under this fixed element name need both FlagSix and FlagThree, because
                // MergeIntoDatabase links them to item-list rows (FlagSix) and registry rows
                // (FlagThree or FlagFour) before keeping them.
                if (flags.FlagSix() && flags.FlagThree())
                {
                    ReferenceDataSet.DebtRow debtRow = (ReferenceDataSet.DebtRow)data.ReferenceData().A.NewRow();
                    XmlTableHelper.ReadRowColumns(reader, data.ReferenceData().A.Columns, debtRow);
                    data.ReferenceData().A.A(debtRow);
                }
            }
            else if (Operators.CompareString(name, data.EfrsbDemandData().EfrsbDemand.TableName, false) == 0)
            {
                // The last three row kinds, demand, procedure item and requisite rows, are read
                // without any flag check.
                EfrsbDemandDS.EfrsbDemandRow efrsbDemandRow = (EfrsbDemandDS.EfrsbDemandRow)data.EfrsbDemandData().EfrsbDemand.NewRow();
                XmlTableHelper.ReadRowColumns(reader, data.EfrsbDemandData().EfrsbDemand.Columns, efrsbDemandRow);
                data.EfrsbDemandData().EfrsbDemand.AddEfrsbDemandRow(efrsbDemandRow);
            }
            else if (Operators.CompareString(name, data.ProcedureData().A.TableName, false) == 0)
            {
                Reporting2.U.ItemRow itemRow2 = (Reporting2.U.ItemRow)data.ProcedureData().A.NewRow();
                XmlTableHelper.ReadRowColumns(reader, data.ProcedureData().A.Columns, itemRow2);
                data.ProcedureData().A.A(itemRow2);
            }
            else if (Operators.CompareString(name, data.DocumentData().A.TableName, false) == 0)
            {
                App.Messages.J.RequisiteRow requisiteRow = (App.Messages.J.RequisiteRow)data.DocumentData().A.NewRow();
                XmlTableHelper.ReadRowColumns(reader, data.DocumentData().A.Columns, requisiteRow);
                data.DocumentData().A.A(requisiteRow);
            }
        }

        /// <summary>
        /// Reads the file into a new CaseBundle and returns it with every id still exactly as in
        /// the file. The caller must run MergeIntoDatabase before PersistTables. SourceFileResolver
        /// may return a path other than the one given. Only in that case does the finally block
        /// delete the resolved file, whether or not reading succeeded.
        /// </summary>
        public static CaseBundle LoadDocument(string path, FlagSet flags)
        {
            string text = SourceFileResolver.ResolveSourcePath(path);
            CaseBundle data = new CaseBundle();
            // Fragment conformance lets the file contain several top-level elements with no single
            // root, which the loop below reads one after another.
            XmlReaderSettings xmlReaderSettings = new XmlReaderSettings
            {
                ConformanceLevel = ConformanceLevel.Fragment
            };
            try
            {
                using (XmlReader xmlReader = XmlReader.Create(text, xmlReaderSettings))
                {
                    while (xmlReader.Read() && xmlReader.IsStartElement())
                    {
                        bool flag = !xmlReader.IsEmptyElement;
                        if (flag)
                        {
                            XmlDataImporter.ReadElement(xmlReader, data, flags);
                            // After ReadElement returns, Skip moves past whatever remains of the
                            // element just handled, so the next Read starts at the following
                            // top-level node instead of inside it.
                            xmlReader.Skip();
                        }
                    }
                }
            }
            finally
            {
                // The file is deleted only when the resolved path differs from the caller's path,
                // so the caller's own file is not removed. A failed delete is recorded in the
                // Visual Basic Err state and then cleared, so it never replaces an exception
                // thrown while reading.
                bool flag2 = Operators.CompareString(text, path, false) != 0 && File.Exists(text);
                if (flag2)
                {
                    try
                    {
                        File.Delete(text);
                    }
                    catch (Exception ex)
                    {
                        ProjectData.SetProjectError(ex);
                        ProjectData.ClearProjectError();
                    }
                }
            }
            return data;
        }

        /// <summary>
        /// Rewrites identifiers across the bundle so it can be inserted under a new procedure. For
        /// most tables each row gets a new Guid, and its old id is recorded in a bundle dictionary
        /// pointing at the surviving row. Foreign keys are then looked up there and replaced, or
        /// cleared when the target is unknown. Groups, managers, references, contacts and some
        /// categories are matched against stored records first, and a match reuses the stored row
        /// instead of inserting a copy. Sections run in dependency order: each one reads only
        /// dictionaries filled earlier.
        /// </summary>
        public static void MergeIntoDatabase(CaseBundle data, FlagSet flags)
        {
            AccountDataSet accounts = AppointmentSync.RecordRepository.LoadAllRecords();
            // ToList takes a snapshot so the loop body can change the rows. Groups match stored
            // ones only when both Description and GroupName are equal.
            foreach (AccountDataSet.GroupRow group in data.PaymentData().Groups.ToList())
            {
                AccountDataSet.GroupRow existing = accounts.Groups.FirstOrDefault(item => Operators.CompareString(item.Description, group.Description, false) == 0 && Operators.CompareString(item.GroupName, group.GroupName, false) == 0);
                if (existing == null)
                {
                    Guid oldId = group.GroupId;
                    // An unmatched group gets a new GroupId, but it is recorded under the old one.
                    // For example, a file group with id X becomes id N, and
                    // PaymentScheduleRecords[X] returns the row now holding N, so teams and
                    // contacts that pointed to X are moved to N.
                    group.GroupId = Guid.NewGuid();
                    data.PaymentScheduleRecords().Add(oldId, group);
                }
                else
                {
                    // AcceptChanges turns the imported row from Added to Unchanged, so the save in
                    // PersistTables does not insert a duplicate of the stored group. If the ids
                    // differ, the stored row is recorded under the file id, and links then resolve
                    // to the stored GroupId.
                    group.AcceptChanges();
                    if (group.GroupId == existing.GroupId)
                    {
                        data.PaymentScheduleRecords().Add(group.GroupId, group);
                    }
                    else
                    {
                        data.PaymentScheduleRecords().Add(group.GroupId, existing);
                    }
                }
            }

            ManagerTable managers = DataSync.RecordRepository2.LoadAll();
            foreach (ManagerTable.ManagerRow manager in data.LotData().A.ToList())
            {
                // Managers match on column a alone, and both outcomes follow the same pattern as
                // groups: a new id with a mapping on a miss, or an accepted row mapped to itself
                // or to the stored row on a hit.
                ManagerTable.ManagerRow existing = managers.A.FirstOrDefault(item => Operators.CompareString(item.a, manager.a, false) == 0);
                if (existing == null)
                {
                    Guid oldId = manager.A;
                    manager.A = Guid.NewGuid();
                    data.LotRecords().Add(oldId, manager);
                }
                else
                {
                    manager.AcceptChanges();
                    if (manager.A == existing.A)
                    {
                        data.LotRecords().Add(manager.A, manager);
                    }
                    else
                    {
                        data.LotRecords().Add(manager.A, existing);
                    }
                }
            }

            // References are matched by a key made from column a with surrounding spaces trimmed
            // and letters lowered in the current culture, so " Smith " and "smith" share one
            // entry.
            Dictionary<string, ProcedureDataSet.ReferenceRow> references = EntryLookup.BuildIndex(AppointmentSync.CreditorTableAccess.LoadAllCreditors().A);
            foreach (ProcedureDataSet.ReferenceRow reference in data.DebtData().A.ToList())
            {
                string key = reference.a.Trim().ToLower();
                if (references.ContainsKey(key))
                {
                    // A match maps the file id to the stored row, and the imported row is deleted.
                    // Because it was still Added, Delete removes it from the table, which is why
                    // the loop runs over a ToList snapshot.
                    data.DebtRecords().Add(reference.A, references[key]);
                    reference.Delete();
                }
                else
                {
                    // With no match, the row gets a new id and its key joins the index. A later
                    // row in the same file with the same key then hits the branch above and
                    // resolves to this first row instead of being inserted twice.
                    Guid oldId = reference.A;
                    reference.A = Guid.NewGuid();
                    data.DebtRecords().Add(oldId, reference);
                    references.Add(key, reference);
                }
            }

            BankContactCollection knownContacts = DataAccess.AddressRepository.LoadByFilter(StringTable.ao(), null);
            // ToArray takes a snapshot because duplicate contacts are deleted inside the loop.
            // oldId is captured before any branch changes A, since every mapping below is keyed by
            // the id in the file.
            foreach (BankContactCollection.ContactRow contact in data.InvoiceData().A.ToArray())
            {
                BankContactCollection.ContactRow match = EntryLookup.FindMatchingEntry(knownContacts.A, contact);
                Guid oldId = contact.A;
                if (match == null)
                {
                    // A contact with no stored match becomes a new record: A and r get fresh
                    // Guids, P is set to the current user's id, and U is moved to the remapped
                    // group through PaymentScheduleRecords when the Bo check allows it. An unknown
                    // group id sends U to the BP() call instead.
                    contact.A = Guid.NewGuid();
                    contact.r = Guid.NewGuid();
                    if (!contact.Bo())
                    {
                        if (data.PaymentScheduleRecords().ContainsKey(contact.U))
                        {
                            contact.U = data.PaymentScheduleRecords()[contact.U].GroupId;
                        }
                        else
                        {
                            contact.BP();
                        }
                    }
                    contact.P = data.CurrentUser().Id;
                    contact.bB();
                }
                else
                {
                    // Looks for a row from this same import that already carries the matched
                    // stored id, meaning an earlier contact in the file matched the same stored
                    // record.
                    BankContactCollection.ContactRow imported = data.InvoiceData().A.FirstOrDefault(item => item.A == match.A);
                    if (imported == null || contact.A == imported.A)
                    {
                        // This contact is the first to claim the stored record: it takes the
                        // stored id and is marked Unchanged so it is not inserted. With FlagOne,
                        // its e column receives a note built from the stored row's fields. Edits
                        // made after AcceptChanges leave the row Modified, so the later save
                        // updates the stored contact.
                        contact.A = match.A;
                        contact.AcceptChanges();
                        if (flags.FlagOne())
                        {
                            contact.e = XmlDataImporter.BuildMergeNote(match);
                            contact.P = data.CurrentUser().Id;
                            contact.bB();
                        }
                    }
                    else
                    {
                        // A second file contact matched the same stored record. Its file id is
                        // mapped to the surviving row, and any earlier mappings that pointed at
                        // this row are moved to the survivor too. For example, if X was mapped to
                        // this row before, X now resolves to imported. This row is then deleted
                        // and the truncation below is skipped.
                        data.InvoiceRecords().Add(oldId, imported);
                        if (data.InvoiceRecords().ContainsValue(contact))
                        {
                            Guid[] keys = data.InvoiceRecords().Where(pair => pair.Value.A == contact.A).Select(pair => pair.Key).ToArray();
                            foreach (Guid key in keys)
                            {
                                data.InvoiceRecords()[key] = imported;
                            }
                        }
                        contact.Delete();
                        continue;
                    }
                }
                // Columns b and h are cut to 255 characters for both new and adopted contacts. A
                // 300-character b keeps its first 255 characters.
                if (contact.b.Length > 255)
                {
                    contact.b = contact.b.Substring(0, 255);
                }
                if (contact.h.Length > 255)
                {
                    contact.h = contact.h.Substring(0, 255);
                }
                // The contact is recorded under its file id whether it is new or took a stored id,
                // so other tables can follow the link by that file id.
                data.InvoiceRecords().Add(oldId, contact);
            }

            // The import must have produced at least one debtor row and one procedure row, because
            // both sections read row 0 directly. The debtor takes the bundle's SessionId as its
            // own id and ParentId as o, and V gets a fresh Guid.
            DebtorTable.DebtorRow debtor = data.ClaimData().A[0];
            debtor.A = data.SessionId();
            debtor.V = Guid.NewGuid();
            debtor.o = data.ParentId();
            debtor.BB();
            debtor.BC();
            // Contact links on the debtor are rewritten through InvoiceRecords. An empty Guid is
            // left untouched, and an id that no imported contact carried goes to the column's
            // fallback call instead of keeping a dangling reference.
            if (!debtor.Bw() && debtor.r != Guid.Empty)
            {
                if (data.InvoiceRecords().ContainsKey(debtor.r))
                {
                    debtor.r = data.InvoiceRecords()[debtor.r].A;
                }
                else
                {
                    debtor.BX();
                }
            }
            if (!debtor.Ch() && debtor.al != Guid.Empty)
            {
                if (data.InvoiceRecords().ContainsKey(debtor.al))
                {
                    debtor.al = data.InvoiceRecords()[debtor.al].A;
                }
                else
                {
                    debtor.CI();
                }
            }

            // The procedure row takes the bundle's Id and is tied to the debtor by SessionId and
            // to the parent by ParentId. Its af column is set to 1.
            ManagerProcedureDataSet.ManagerProcedureRow procedure = data.DemandData().A[0];
            procedure.IdentifierValue4 = data.Id();
            procedure.B = data.SessionId();
            procedure.A = data.ParentId();
            procedure.IdentifierValue7 = Guid.NewGuid();
            procedure.af = 1;
            // Each of the procedure's four contact links (IdentifierValue2, 6, 1 and 3) is handled
            // alike: a null column or an empty Guid is left alone, a known file id becomes the
            // remapped contact's A, and an unknown one is set to null.
            if (!procedure.IsColumn05Null() && procedure.IdentifierValue2 != Guid.Empty)
            {
                if (data.InvoiceRecords().ContainsKey(procedure.IdentifierValue2))
                {
                    procedure.IdentifierValue2 = data.InvoiceRecords()[procedure.IdentifierValue2].A;
                }
                else
                {
                    procedure.SetColumn05ToNull();
                }
            }
            if (!procedure.IsColumn20Null() && procedure.IdentifierValue6 != Guid.Empty)
            {
                if (data.InvoiceRecords().ContainsKey(procedure.IdentifierValue6))
                {
                    procedure.IdentifierValue6 = data.InvoiceRecords()[procedure.IdentifierValue6].A;
                }
                else
                {
                    procedure.SetColumn20ToNull();
                }
            }
            if (!procedure.Bm() && procedure.IdentifierValue1 != Guid.Empty)
            {
                if (data.InvoiceRecords().ContainsKey(procedure.IdentifierValue1))
                {
                    procedure.IdentifierValue1 = data.InvoiceRecords()[procedure.IdentifierValue1].A;
                }
                else
                {
                    procedure.BN();
                }
            }
            if (procedure.a.Equals(RecordHelper.OwnershipType2.D) || procedure.a.Equals(RecordHelper.OwnershipType2.B))
            {
                if (!procedure.Cv() && !string.IsNullOrEmpty(procedure.an))
                {
                    procedure.an = data.DemandData().A[0].an;
                }
            }
            if (!procedure.IsColumn08Null() && procedure.IdentifierValue3 != Guid.Empty)
            {
                if (data.InvoiceRecords().ContainsKey(procedure.IdentifierValue3))
                {
                    procedure.IdentifierValue3 = data.InvoiceRecords()[procedure.IdentifierValue3].A;
                }
                else
                {
                    procedure.SetColumn08ToNull();
                }
            }

            // Teams always get new ids and the procedure's Id as owner. A ParentId is taken from
            // the group mapping when it appears there and cleared otherwise. ArbitrationRecords
            // keeps old-to-new so registry rows can point to the new team later.
            foreach (ManagerProcedureTeamDataSet.TeamRow team in data.ArbitrationData().TeamTable)
            {
                Guid oldId = team.Id;
                team.Id = Guid.NewGuid();
                team.OwnerId = data.Id();
                if (!team.IsParentIdNull())
                {
                    if (data.PaymentScheduleRecords().ContainsKey(team.ParentId))
                    {
                        team.ParentId = data.PaymentScheduleRecords()[team.ParentId].GroupId;
                    }
                    else
                    {
                        team.SetParentIdNull();
                    }
                }
                data.ArbitrationRecords().Add(oldId, team);
            }

            // Claimant rows have no fallback: each g must be a contact id that appears in
            // InvoiceRecords, because the value is read through the indexer without a ContainsKey
            // check. The same holds for notice column b below.
            foreach (ReportDataSet.ClaimantRow claimant in data.ReportData().A)
            {
                claimant.A = Guid.NewGuid();
                claimant.E = data.SessionId();
                claimant.g = data.InvoiceRecords()[claimant.g].A;
            }

            // Notices are recorded in NoticeRecords so that transaction References and item-list
            // column L, handled later, can be moved to the new notice ids.
            foreach (AccountSet.AccountEntry notice in data.NoticeData().A)
            {
                Guid oldId = notice.A;
                notice.A = Guid.NewGuid();
                notice.J = Guid.NewGuid();
                notice.a = data.SessionId();
                notice.b = data.InvoiceRecords()[notice.b].A;
                data.NoticeRecords().Add(oldId, notice);
            }

            // Accounts and transactions are remapped only with FlagSeven, the only case in which
            // ReadRow loaded them. Each account's Name column receives the procedure Id, and
            // column c receives the current user's id when the i check returns false.
            if (flags.FlagSeven())
            {
                foreach (AccountDataSet.AccountRow account in data.PaymentData().Accounts)
                {
                    Guid oldId = account.AccountId;
                    account.AccountId = Guid.NewGuid();
                    account.Name = data.Id();
                    if (!account.i())
                    {
                        account.c = data.CurrentUser().Id;
                    }
                    data.PaymentRecords().Add(oldId, account);
                }
                // Transactions that shared one value in column e in the file keep sharing one new
                // value. The first transaction with old X creates new Y, and every later
                // transaction with X also gets Y.
                Dictionary<Guid, Guid> linkIds = new Dictionary<Guid, Guid>();
                foreach (AccountDataSet.TransactionRow transactionRow in data.PaymentData().Transactions)
                {
                    // Q keeps the transaction's file id before TransactionId is replaced. Later
                    // code finds transactions by their old id through Q: the registry, creditor
                    // row, change and mail-out sections here, and the second pass in
                    // PersistTables.
                    transactionRow.Q = transactionRow.TransactionId;
                    transactionRow.p = Guid.NewGuid();
                    transactionRow.TransactionId = transactionRow.p;
                    // The transaction's account must be one of the imported accounts. The indexer
                    // has no fallback, so AccountId must appear in PaymentRecords, which the loop
                    // just above filled.
                    transactionRow.AccountId = data.PaymentRecords()[transactionRow.AccountId].AccountId;
                    if (!transactionRow.Y())
                    {
                        if (data.NoticeRecords().ContainsKey(transactionRow.Reference))
                        {
                            transactionRow.Reference = data.NoticeRecords()[transactionRow.Reference].A;
                        }
                        else
                        {
                            transactionRow.y();
                        }
                    }
                    if (!transactionRow.Z() && transactionRow.e != Guid.Empty)
                    {
                        if (linkIds.ContainsKey(transactionRow.e))
                        {
                            transactionRow.e = linkIds[transactionRow.e];
                        }
                        else
                        {
                            Guid oldLink = transactionRow.e;
                            transactionRow.e = Guid.NewGuid();
                            linkIds.Add(oldLink, transactionRow.e);
                        }
                    }
                    if (!transactionRow.aI())
                    {
                        transactionRow.Status = data.CurrentUser().Id;
                    }
                    // These four calls run on every imported transaction, followed by clearing M,
                    // regardless of the row's contents.
                    transactionRow.ap();
                    transactionRow.ak();
                    transactionRow.ar();
                    transactionRow.at();
                    transactionRow.M = false;
                }
            }

            // Hearing notes are remapped only with FlagFour, and their mapping is kept so creditor
            // column B can move to the new note id.
            if (flags.FlagFour())
            {
                foreach (CreditorRegistry.h.NoteRow note in data.HearingData().A)
                {
                    Guid oldId = note.A;
                    note.A = Guid.NewGuid();
                    note.a = data.Id();
                    if (!note.I())
                    {
                        note.b = data.CurrentUser().Id;
                    }
                    data.HearingRecords().Add(oldId, note);
                }
            }

            // The creditor's file id is kept in GroupId, and a new id goes into both OwnerId and
            // A. For example, file id X becomes GroupId X and A N. A SessionId that pointed at the
            // row itself moves to N. A SessionId pointing at another creditor is cleared for now,
            // and PersistTables restores it from original after the first save, together with
            // columns 16 and 17.
            if (flags.FlagFour() || flags.FlagThree())
            {
                foreach (CreditorRegistryDataSet.CreditorRow creditor in data.CreditorData().A)
                {
                    creditor.GroupId = creditor.A;
                    creditor.OwnerId = Guid.NewGuid();
                    creditor.A = creditor.OwnerId;
                    creditor.RecordId = data.Id();
                    if (creditor.SessionId == creditor.GroupId)
                    {
                        creditor.SessionId = creditor.A;
                    }
                    else
                    {
                        creditor.SetValue15Null();
                    }
                    creditor.SetValue16Null();
                    creditor.SetValue17Null();
                    if (!creditor.IsValue2Null())
                    {
                        if (data.HearingRecords().ContainsKey(creditor.B))
                        {
                            creditor.B = data.HearingRecords()[creditor.B].A;
                        }
                        else
                        {
                            creditor.SetValue2Null();
                        }
                    }
                    if (!creditor.IsColumn08Null())
                    {
                        creditor.ExternalId = data.CurrentUser().Id;
                    }
                    // Column a moves to the remapped contact only when that contact is known.
                    // Unlike most links in this method, an unknown value is left as it was rather
                    // than set to null.
                    if (data.InvoiceRecords().ContainsKey(creditor.a))
                    {
                        creditor.a = data.InvoiceRecords()[creditor.a].A;
                    }
                }

                Dictionary<Guid, Guid> supplierIds = new Dictionary<Guid, Guid>();
                // Registry rows keep their file id in OwnerId2 and take a new Identifier. Each row
                // must find its creditor by the creditor's old id (GroupId). A row whose creditor
                // is missing is deleted, which is why the loop runs over a ToArray snapshot.
                foreach (CreditorRegistryDataSet.CreditorRegistryRow registryRow in data.CreditorData().a.ToArray())
                {
                    registryRow.OwnerId2 = registryRow.Identifier;
                    registryRow.BranchId = Guid.NewGuid();
                    registryRow.Identifier = registryRow.BranchId;
                    CreditorRegistryDataSet.CreditorRow creditor = data.CreditorData().A.FirstOrDefault(item => item.GroupId == registryRow.CreditorId);
                    if (creditor == null)
                    {
                        registryRow.Delete();
                    }
                    else
                    {
                        registryRow.CreditorId = creditor.A;
                        // A ProfileId pointing at the row itself follows the new Identifier. Other
                        // ProfileIds, and the columns cleared just below, are filled back in by
                        // PersistTables from original once all registry rows have been inserted.
                        if (registryRow.ProfileId == registryRow.OwnerId2)
                        {
                            registryRow.ProfileId = registryRow.Identifier;
                        }
                        else
                        {
                            registryRow.SetColumn36Null();
                        }
                        registryRow.SetColumn37Null();
                        registryRow.SetColumn38Null();
                        registryRow.SetGroupNull();
                        if (creditor.D == 100)
                        {
                            registryRow.SetStatusNull();
                        }
                        if (!registryRow.IsColumn43Null())
                        {
                            if (data.DebtRecords().ContainsKey(registryRow.SourceId))
                            {
                                registryRow.SourceId = data.DebtRecords()[registryRow.SourceId].A;
                            }
                            else
                            {
                                registryRow.SetColumn43Null();
                            }
                        }
                        // The transaction link is resolved through Q, the old transaction id. When
                        // FlagSeven is off, the Transactions table is empty, so this column is
                        // always set to null.
                        if (!registryRow.IsColumn53Null())
                        {
                            AccountDataSet.TransactionRow transactionRow = data.PaymentData().Transactions.FirstOrDefault(item => item.Q == registryRow.OwnerId);
                            if (transactionRow == null)
                            {
                                registryRow.SetColumn53Null();
                            }
                            else
                            {
                                registryRow.OwnerId = transactionRow.TransactionId;
                            }
                        }
                        // Supplier ids are not matched to any table. Rows that shared an old
                        // SupplierId get one shared new Guid, using the same first-seen scheme as
                        // transaction column e.
                        if (!registryRow.IsColumn45Null() && registryRow.SupplierId != Guid.Empty)
                        {
                            if (supplierIds.ContainsKey(registryRow.SupplierId))
                            {
                                registryRow.SupplierId = supplierIds[registryRow.SupplierId];
                            }
                            else
                            {
                                Guid newId = Guid.NewGuid();
                                supplierIds.Add(registryRow.SupplierId, newId);
                                registryRow.SupplierId = newId;
                            }
                        }
                        if (!registryRow.IsColumn34Null())
                        {
                            registryRow.ParentId = data.CurrentUser().Id;
                        }
                        // ReferenceId2 points to a team, and it uses the ArbitrationRecords filled
                        // in the team loop above. An unknown team id clears the column.
                        if (!registryRow.IsField04Null())
                        {
                            if (data.ArbitrationRecords().ContainsKey(registryRow.ReferenceId2))
                            {
                                registryRow.ReferenceId2 = data.ArbitrationRecords()[registryRow.ReferenceId2].Id;
                            }
                            else
                            {
                                registryRow.SetField04Null();
                            }
                        }
                    }
                }

                // Creditor rows of the second kind keep their file id in TypeId, take a new
                // RegistryId, and must find their registry row through its old id (OwnerId2).
                // Orphans are deleted. Columns E, e and F are cleared here and restored from
                // original in PersistTables.
                foreach (CreditorRegistryDataSet.CreditorRow2 creditorRow in data.CreditorData().B.ToArray())
                {
                    creditorRow.TypeId = creditorRow.RegistryId;
                    creditorRow.GroupId = Guid.NewGuid();
                    creditorRow.RegistryId = creditorRow.GroupId;
                    CreditorRegistryDataSet.CreditorRegistryRow registryRow = data.CreditorData().a.FirstOrDefault(item => item.OwnerId2 == creditorRow.AltId);
                    if (registryRow == null)
                    {
                        creditorRow.Delete();
                    }
                    else
                    {
                        creditorRow.AltId = registryRow.Identifier;
                        if (creditorRow.ParentId == creditorRow.TypeId)
                        {
                            creditorRow.ParentId = creditorRow.RegistryId;
                        }
                        else
                        {
                            creditorRow.SetColENull();
                        }
                        creditorRow.SetColeNull();
                        creditorRow.SetColFNull();
                        if (!creditorRow.IsParentIdNull())
                        {
                            // ParentId2 is moved to the new transaction whose old id (Q) matches,
                            // or the parent column is set to null when no such transaction was
                            // imported.
                            AccountDataSet.TransactionRow transactionRow = data.PaymentData().Transactions.FirstOrDefault(item => item.Q == creditorRow.ParentId2);
                            if (transactionRow == null)
                            {
                                creditorRow.SetParentIdNull();
                            }
                            else
                            {
                                creditorRow.ParentId2 = transactionRow.TransactionId;
                            }
                        }
                    }
                }
            }

            if (flags.FlagFour())
            {
                // Creditor account rows, read only with FlagFour, keep the old Key in AccountId
                // and take a new Key. They are deleted when no registry row carries their RefKey
                // as its old id. Columns 5 to 7 are handled like the other self-links: own-row
                // links are kept, and the rest are restored later.
                foreach (CreditorRegistryDataSet.CreditorAccountRow accountRow in data.CreditorData().b.ToArray())
                {
                    accountRow.AccountId = accountRow.Key;
                    accountRow.CurrencyId = Guid.NewGuid();
                    accountRow.Key = accountRow.CurrencyId;
                    CreditorRegistryDataSet.CreditorRegistryRow registryRow = data.CreditorData().a.FirstOrDefault(item => item.OwnerId2 == accountRow.RefKey);
                    if (registryRow == null)
                    {
                        accountRow.Delete();
                    }
                    else
                    {
                        accountRow.RefKey = registryRow.Identifier;
                        if (accountRow.OwnerId == accountRow.AccountId)
                        {
                            accountRow.OwnerId = accountRow.Key;
                        }
                        else
                        {
                            accountRow.SetColumn5Null();
                        }
                        accountRow.SetColumn6Null();
                        accountRow.SetColumn7Null();
                    }
                }
            }

            if (flags.FlagFour() || flags.FlagThree())
            {
                foreach (App.Messages.J.RequisiteRow requisite in data.DocumentData().A)
                {
                    Guid oldId = requisite.A;
                    // Only the first requisite row with a given file id gets a new id and the
                    // procedure's Id. A later row repeating that id is left untouched and is not
                    // recorded again.
                    if (!data.DocumentRecords().ContainsKey(oldId))
                    {
                        requisite.A = Guid.NewGuid();
                        requisite.a = data.Id();
                        data.DocumentRecords().Add(oldId, requisite);
                    }
                }
            }

            if (flags.FlagSix())
            {
                ItemGroup categories = DataAccess.BalanceRepository.LoadAllRows();
                foreach (ItemGroup.AssetCategoryRow category in data.TradeData().A.ToArray())
                {
                    // Only categories with both b and f set are matched: first against stored
                    // categories by column a, then against categories already kept from this file.
                    // FirstOrDefault over the dictionary yields a default pair when nothing
                    // matches, so its Value, and therefore existing, is null.
                    if (category.b && category.f)
                    {
                        ItemGroup.AssetCategoryRow existing = categories.A.FirstOrDefault(item => Operators.CompareString(item.a, category.a, false) == 0);
                        if (existing == null)
                        {
                            existing = data.TradeRecords().FirstOrDefault(pair => pair.Value.b && pair.Value.f && Operators.CompareString(pair.Value.a, category.a, false) == 0).Value;
                        }
                        if (existing != null)
                        {
                            // The matched category takes the place of this row: the file id maps
                            // to it, and this imported row is deleted instead of inserted.
                            data.TradeRecords().Add(category.A, existing);
                            category.Delete();
                            continue;
                        }
                    }
                    Guid oldId = category.A;
                    category.A = Guid.NewGuid();
                    // A kept category with f set goes to the k() call. Without f, it is tied to
                    // this procedure through column c.
                    if (category.f)
                    {
                        category.k();
                    }
                    else
                    {
                        category.c = data.Id();
                    }
                    if (!category.M())
                    {
                        category.d = data.CurrentUser().Id;
                    }
                    category.o();
                    data.TradeRecords().Add(oldId, category);
                }

                foreach (DebtAccount.ItemListRow itemRow in data.ManagerData().A)
                {
                    // Item-list rows keep their file id in ac, which the debt rows here and the
                    // transactions in PersistTables use to find them. B is remapped only when the
                    // category is known and is otherwise left as in the file.
                    itemRow.ac = itemRow.A;
                    itemRow.aC = Guid.NewGuid();
                    itemRow.A = itemRow.aC;
                    itemRow.a = data.Id();
                    if (data.TradeRecords().ContainsKey(itemRow.B))
                    {
                        itemRow.B = data.TradeRecords()[itemRow.B].A;
                    }
                    if (!itemRow.ar())
                    {
                        if (flags.FlagFour() || flags.FlagThree())
                        {
                            CreditorRegistryDataSet.CreditorRegistryRow registryRow = data.CreditorData().a.FirstOrDefault(item => item.OwnerId2 == itemRow.I);
                            if (registryRow == null)
                            {
                                itemRow.aS();
                            }
                            else
                            {
                                itemRow.I = registryRow.Identifier;
                            }
                        }
                        else
                        {
                            itemRow.aS();
                        }
                    }
                    if (!itemRow.ax())
                    {
                        if (data.NoticeRecords().ContainsKey(itemRow.L))
                        {
                            itemRow.L = data.NoticeRecords()[itemRow.L].A;
                        }
                        else
                        {
                            itemRow.aY();
                        }
                    }
                    if (!itemRow.Bf())
                    {
                        itemRow.P = data.CurrentUser().Id;
                    }
                    itemRow.t = false;
                }

                // Debtors rows get new ids and are recorded in OrderRecords, which PersistTables
                // uses to re-point transaction columns m and P. A null Name becomes an empty
                // string.
                foreach (DebtorsDataSet.DebtorsRow debtorsRow in data.OrderData().Debtors)
                {
                    Guid oldId = debtorsRow.RecordId;
                    debtorsRow.RecordId = Guid.NewGuid();
                    debtorsRow.ReferenceId = data.Id();
                    if (debtorsRow.IsNameNull())
                    {
                        debtorsRow.Name = string.Empty;
                    }
                    if (!debtorsRow.IsAccountIdNull())
                    {
                        debtorsRow.AccountId = data.CurrentUser().Id;
                    }
                    debtorsRow.IsLocked = false;
                    data.OrderRecords().Add(oldId, debtorsRow);
                }
            }

            if (flags.FlagFive())
            {
                // Record rows must be remapped before ledger rows, because each ledger row is kept
                // only when its column a names a record from this file. Otherwise it is deleted,
                // which is why the ledger loop runs over a ToArray snapshot.
                foreach (RecordSet3.RecordRow recordRow in data.SessionData().A)
                {
                    Guid oldId = recordRow.A;
                    recordRow.A = Guid.NewGuid();
                    recordRow.a = data.Id();
                    if (!recordRow.Q())
                    {
                        recordRow.f = data.CurrentUser().Id;
                    }
                    data.SessionRecords().Add(oldId, recordRow);
                }
                foreach (LedgerTable.LedgerRow ledgerRow in data.CourtData().A.ToArray())
                {
                    ledgerRow.A = Guid.NewGuid();
                    if (data.SessionRecords().ContainsKey(ledgerRow.a))
                    {
                        ledgerRow.a = data.SessionRecords()[ledgerRow.a].A;
                    }
                    else
                    {
                        ledgerRow.Delete();
                    }
                }
            }

            if (flags.FlagEight())
            {
                // Change rows are recorded in CollateralRecords before the mail-out loop below
                // reads that dictionary to move ProfileId. Column D follows the transaction old-id
                // lookup through Q.
                foreach (ChangeSet.ChangeRow changeRow in data.CollateralData().A)
                {
                    Guid oldId = changeRow.A;
                    changeRow.A = Guid.NewGuid();
                    changeRow.C = data.Id();
                    if (!changeRow.p())
                    {
                        AccountDataSet.TransactionRow transactionRow = data.PaymentData().Transactions.FirstOrDefault(item => item.Q == changeRow.D);
                        if (transactionRow == null)
                        {
                            changeRow.Q();
                        }
                        else
                        {
                            changeRow.D = transactionRow.TransactionId;
                        }
                    }
                    if (!changeRow.r())
                    {
                        changeRow.E = data.CurrentUser().Id;
                    }
                    data.CollateralRecords().Add(oldId, changeRow);
                }

                // Incoming rows are linked to registry rows through the registry's old id. They
                // are recorded in BankRecords for the mail-out ContactId restored in
                // PersistTables. Their own column f is left for PersistTables too.
                foreach (IncomingMailDataSet.IncomingMailRow incomingRow in data.BankData().A)
                {
                    Guid oldId = incomingRow.A;
                    incomingRow.A = Guid.NewGuid();
                    incomingRow.a = data.Id();
                    if (!incomingRow.aF())
                    {
                        CreditorRegistryDataSet.CreditorRegistryRow registryRow = data.CreditorData().a.FirstOrDefault(item => item.OwnerId2 == incomingRow.l);
                        if (registryRow == null)
                        {
                            incomingRow.af();
                        }
                        else
                        {
                            incomingRow.l = registryRow.Identifier;
                        }
                    }
                    if (!incomingRow.T())
                    {
                        incomingRow.E = data.CurrentUser().Id;
                    }
                    incomingRow.w();
                    incomingRow.K = false;
                    data.BankRecords().Add(oldId, incomingRow);
                }

                // Mail-out rows move ClientId through transactions, CampaignId through contacts
                // and ProfileId through change rows, and clear each link that cannot be resolved.
                // ContactId points at incoming rows and is always cleared here. PersistTables sets
                // it again after both tables are saved.
                foreach (MailOutDataSet.MailOutRow mailOutRow in data.ContractData().MailOutTable)
                {
                    Guid oldId = mailOutRow.Id;
                    mailOutRow.Id = Guid.NewGuid();
                    mailOutRow.OwnerId = data.Id();
                    if (!mailOutRow.IsClientIdNull())
                    {
                        AccountDataSet.TransactionRow transactionRow = data.PaymentData().Transactions.FirstOrDefault(item => item.Q == mailOutRow.ClientId);
                        if (transactionRow == null)
                        {
                            mailOutRow.SetClientIdNull();
                        }
                        else
                        {
                            mailOutRow.ClientId = transactionRow.TransactionId;
                        }
                    }
                    if (!mailOutRow.IsCampaignIdNull())
                    {
                        if (data.InvoiceRecords().ContainsKey(mailOutRow.CampaignId))
                        {
                            mailOutRow.CampaignId = data.InvoiceRecords()[mailOutRow.CampaignId].A;
                        }
                        else
                        {
                            mailOutRow.SetCampaignIdNull();
                        }
                    }
                    if (!mailOutRow.IsProfileIdNull())
                    {
                        if (data.CollateralRecords().ContainsKey(mailOutRow.ProfileId))
                        {
                            mailOutRow.ProfileId = data.CollateralRecords()[mailOutRow.ProfileId].A;
                        }
                        else
                        {
                            mailOutRow.SetProfileIdNull();
                        }
                    }
                    if (!mailOutRow.IsAccountIdNull())
                    {
                        mailOutRow.AccountId = data.CurrentUser().Id;
                    }
                    mailOutRow.SetContactIdNull();
                    mailOutRow.IsHtml = false;
                    data.ContractRecords().Add(oldId, mailOutRow);
                }

                // Expense rows only get a new id, the procedure Id and the user id. No mapping is
                // kept for them because nothing else in this import points at them.
                foreach (CreditorRegistry.V.ExpenseRow expenseRow in data.VehicleData().A)
                {
                    expenseRow.A = Guid.NewGuid();
                    expenseRow.a = data.Id();
                    if (!expenseRow.p())
                    {
                        expenseRow.F = data.CurrentUser().Id;
                    }
                    expenseRow.G = false;
                }
            }

            if (flags.FlagSix() && flags.FlagThree())
            {
                // Debt rows survive only when the claim check on procedure column a passes and
                // both of their links resolve: A to an item-list row through its old id in ac, and
                // a to a registry row through OwnerId2. Any miss deletes the row.
                bool claimActive = ClaimLinkService.IsClaimActive(procedure.a, null);
                foreach (ReferenceDataSet.DebtRow debtRow in data.ReferenceData().A.ToArray())
                {
                    DebtAccount.ItemListRow itemRow = data.ManagerData().A.FirstOrDefault(item => item.ac == debtRow.A);
                    CreditorRegistryDataSet.CreditorRegistryRow registryRow = data.CreditorData().a.FirstOrDefault(item => item.OwnerId2 == debtRow.a);
                    if (!claimActive || itemRow == null || registryRow == null)
                    {
                        debtRow.Delete();
                    }
                    else
                    {
                        debtRow.A = itemRow.A;
                        debtRow.a = registryRow.Identifier;
                    }
                }
            }

            // Every demand row is moved to the new procedure and debtor ids. Rows with item_type 6
            // must point at an imported registry row, and rows with item_type 7 at a remapped
            // requisite. Such a row with a null or unresolved item_id is deleted. Other types keep
            // item_id as read.
            foreach (EfrsbDemandDS.EfrsbDemandRow demand in data.EfrsbDemandData().EfrsbDemand.ToArray())
            {
                demand.id = Guid.NewGuid();
                demand.manager_procedure_id = data.Id();
                demand.debtor_id = data.SessionId();
                if (demand.item_type == 6)
                {
                    if (demand.Isitem_idNull())
                    {
                        demand.Delete();
                        continue;
                    }
                    CreditorRegistryDataSet.CreditorRegistryRow registryRow = data.CreditorData().a.FirstOrDefault(item => item.OwnerId2 == demand.item_id);
                    if (registryRow == null)
                    {
                        demand.Delete();
                        continue;
                    }
                    demand.item_id = registryRow.Identifier;
                }
                if (demand.item_type == 7)
                {
                    if (demand.Isitem_idNull())
                    {
                        demand.Delete();
                    }
                    else
                    {
                        App.Messages.J.RequisiteRow requisite = null;
                        if (!data.DocumentRecords().TryGetValue(demand.item_id, out requisite))
                        {
                            demand.Delete();
                        }
                        else
                        {
                            demand.item_id = requisite.A;
                        }
                    }
                }
            }

            foreach (Reporting2.U.ItemRow itemRow in data.ProcedureData().A)
            {
                itemRow.A = Guid.NewGuid();
                itemRow.a = data.SessionId();
                // Column B moves to the remapped contact only when the S check returns false and
                // the contact is known. An unknown id stays as in the file.
                if (!itemRow.S() && data.InvoiceRecords().ContainsKey(itemRow.B))
                {
                    itemRow.B = data.InvoiceRecords()[itemRow.B].A;
                }
            }

            // Accounting groups are created last, after all remapping, so they are added directly
            // under the procedure's final Id.
            XmlDataImporter.EnsureAccountingGroups(data, flags);
        }

        /// <summary>
        /// Without FlagSeven, no accounts or transactions were imported, and this method asks
        /// AccountingGroupHelper to create five named accounting groups in PaymentData for the
        /// procedure's Id. With FlagSeven, nothing is added.
        /// </summary>
        public static void EnsureAccountingGroups(CaseBundle data, FlagSet flags)
        {
            if (!flags.FlagSeven())
            {
                AccountingGroupHelper.CreateGroup(data.PaymentData(), data.Id(), GARTARO.Domain.AccountingGroupsEnum.OwnFoundsAU);
                AccountingGroupHelper.CreateGroup(data.PaymentData(), data.Id(), GARTARO.Domain.AccountingGroupsEnum.DebtorsFounds);
                AccountingGroupHelper.CreateGroup(data.PaymentData(), data.Id(), GARTARO.Domain.AccountingGroupsEnum.Cashbox);
                AccountingGroupHelper.CreateGroup(data.PaymentData(), data.Id(), GARTARO.Domain.AccountingGroupsEnum.Mortgage);
                AccountingGroupHelper.CreateGroup(data.PaymentData(), data.Id(), GARTARO.Domain.AccountingGroupsEnum.Makings);
            }
        }

        /// <summary>
        /// Saves the merged bundle in two passes within one transaction. The first pass inserts
        /// each table in an order where referenced rows come first, and calls AcceptChanges after
        /// each save so the rows no longer count as pending. The second pass reads the file ids
        /// from original, restores the links cleared during the merge (contact, transaction,
        /// creditor, category and mail links), and saves the affected tables again.
        /// </summary>
        public static void PersistTables(CaseBundle data, CaseBundle original, FlagSet flags, IDbTransaction transaction)
        {
            bool flag = data.DeclensionInfos().Any();
            if (flag)
            {
                IEntityStore<DeclensionFIOInfo> store = RepositoryFactory.CreateRepository(DbConnectionManager.Connection);
                // The key is copied to a local because a KeyValuePair property cannot be passed by
                // ref. Store may write back through the parameter, but that value is not used
                // afterwards.
                foreach (KeyValuePair<Guid, DeclensionFIOInfo> keyValuePair in data.DeclensionInfos())
                {
                    DeclensionFIOInfo value = keyValuePair.Value;
                    Guid key = keyValuePair.Key;
                    store.Store(value, ref key, transaction);
                }
            }
            // After the payment save, only Groups is accepted. Accounts and Transactions keep
            // their Added state for the inserts made further down.
            AppointmentSync.RecordRepository.SaveRecordChanges(data.PaymentData(), transaction);
            data.PaymentData().Groups.AcceptChanges();
            // The reference insert is skipped when no reference row is still Added. This happens
            // when every file reference matched a stored one and was deleted during the merge.
            flag = data.DebtData().HasChanges(DataRowState.Added);
            if (flag)
            {
                AppointmentSync.CreditorTableAccess.InsertCreditors(data.DebtData(), transaction);
                data.DebtData().AcceptChanges();
            }
            flag = data.LotData().HasChanges(DataRowState.Added);
            if (flag)
            {
                DataSync.RecordRepository2.InsertDataSet(data.LotData(), transaction);
                data.LotData().AcceptChanges();
            }
            // ToArray captures the ids of newly added contacts now. A deferred query run after the
            // AcceptChanges below would see only Unchanged rows and return nothing.
            IEnumerable<Guid> addedContactIds = (from item in data.InvoiceData().A
                                                 where item.RowState == DataRowState.Added
                                                 select item.A).ToArray<Guid>();
            DataAccess.AddressRepository.SaveChanges(data.InvoiceData(), transaction);
            data.InvoiceData().AcceptChanges();
            // The debtor is inserted after the contacts it may point to. Then each newly added
            // contact is linked to the debtor's SessionId.
            DataAccess.DebtorRepository.InsertDebtor(data.ClaimData(), transaction);
            data.ClaimData().AcceptChanges();
            foreach (Guid id in addedContactIds)
            {
                DataAccess.DeclensionRepository.InsertLink(data.SessionId(), id, transaction);
            }
            DataSync.ProcedureService.InsertBooking(data.DemandData(), data.CurrentUser(), transaction);
            data.DemandData().AcceptChanges();
            flag = data.DemandData().A.Any();
            if (flag)
            {
                // The procedure's IdentifierValue4 holds the bundle Id that MergeIntoDatabase
                // assigned, so this record is written for the new procedure. The Any check keeps
                // an empty procedure table from being indexed.
                AppointmentSync.PictureService.InsertRecord(data.DemandData().A[0].IdentifierValue4, transaction);
            }
            flag = data.ArbitrationData().HasChanges(DataRowState.Added);
            if (flag)
            {
                DataSync.ContractRepository.InsertContract(data.ArbitrationData(), transaction);
                data.ArbitrationData().AcceptChanges();
            }
            flag = data.ReportData().HasChanges(DataRowState.Added);
            if (flag)
            {
                DataSync.RecordRepository.InsertRecord(data.ReportData(), transaction);
                data.ReportData().AcceptChanges();
            }
            // Notice entries and accounts are saved before the transactions that were remapped to
            // point at them.
            DataAccess.EntryRepository.InsertEntry(data.NoticeData(), transaction);
            data.NoticeData().AcceptChanges();
            AppointmentSync.AccountRepository.InsertAccounts(data.PaymentData(), transaction);
            data.PaymentData().Accounts.AcceptChanges();
            AppointmentSync.AccountRepository2.SaveChangesBatch(data.PaymentData(), transaction);
            data.PaymentData().Transactions.AcceptChanges();
            flag = flags.FlagFour() || flags.FlagThree();
            if (flag)
            {
                // Only FlagFour loads hearing notes, so under FlagThree alone this insert is
                // skipped. The four creditor-data calls save the first version of the creditor
                // tables, with the cross-row links still cleared.
                bool flag2 = data.HearingData().HasChanges(DataRowState.Added);
                if (flag2)
                {
                    DataAccess.EntryStore.SaveNew(data.HearingData(), transaction);
                    data.HearingData().AcceptChanges();
                }
                DataAccess.DataSetLoader2.InsertEntries(data.CreditorData(), transaction);
                DataAccess.AmountQueries.SaveDataSet(data.CreditorData(), transaction, null);
                DataAccess.LedgerRepository.SaveChanges(data.CreditorData(), transaction);
                DataAccess.DataGateway.SaveChanges(data.CreditorData(), transaction);
                data.CreditorData().AcceptChanges();
                App.Messages.RecordStore.SaveRecordReference(data.DocumentData(), transaction.Connection, transaction);
                data.DocumentData().AcceptChanges();
            }
            // With FlagSix, categories are saved before item-list rows and debtors rows, matching
            // the order in which the merge resolved their links.
            flag = flags.FlagSix();
            if (flag)
            {
                DataAccess.BalanceRepository.SaveChanges(data.TradeData(), transaction);
                data.TradeData().AcceptChanges();
                DataAccess.RecordRepository2.SaveChanges(data.ManagerData(), transaction);
                data.ManagerData().AcceptChanges();
                bool flag4 = data.OrderData().HasChanges(DataRowState.Added);
                if (flag4)
                {
                    DataAccess.OrderDataAccess.InsertAdded(data.OrderData(), transaction);
                    data.OrderData().AcceptChanges();
                }
            }
            flag = flags.FlagFive();
            if (flag)
            {
                AppointmentSync.RecordRepository3.SaveChanges(data.SessionData(), transaction);
                data.SessionData().AcceptChanges();
                bool flag5 = data.CourtData().HasChanges(DataRowState.Added);
                if (flag5)
                {
                    AppointmentSync.TableRepository.SaveAdded(data.CourtData(), transaction);
                    data.CourtData().AcceptChanges();
                }
            }
            // With FlagEight, incoming rows are inserted before mail-out rows, but each still
            // lacks its link to the other. Both links are filled in after these saves, near the
            // end of this method.
            flag = flags.FlagEight();
            if (flag)
            {
                AppointmentSync.RecordRepository2.SaveChanges(data.CollateralData(), transaction);
                data.CollateralData().AcceptChanges();
                bool flag6 = data.BankData().HasChanges(DataRowState.Added);
                if (flag6)
                {
                    AppointmentSync.DocumentRepository.InsertDocuments(data.BankData(), transaction);
                    data.BankData().AcceptChanges();
                }
                DataAccess.RecordRepository3.SaveAllChanges(data.ContractData(), transaction);
                data.ContractData().AcceptChanges();
                bool flag7 = data.VehicleData().HasChanges(DataRowState.Added);
                if (flag7)
                {
                    DataAccess.RecordRepository4.Insert(data.VehicleData(), transaction);
                    data.VehicleData().AcceptChanges();
                }
            }
            bool flag8 = data.EfrsbDemandData().HasChanges(DataRowState.Added);
            if (flag8)
            {
                // Demand rows are inserted through a DAO on the shared connection, and no
                // AcceptChanges follows for this dataset.
                new EfrsbDemandDAO(DbConnectionManager.Connection).DoInsertCommand(data.EfrsbDemandData(), transaction);
            }
            // This restores the aA link between contacts. Original supplies each contact's file id
            // A and the file id of the contact it links to. For example, file contact X with aA Y
            // resolves to row P, and aA becomes the new id of the row mapped from Y. The link is
            // written when FlagOne is set, or when P was inserted by this import and its ba check
            // returns true.
            foreach (BankContactCollection.ContactRow contact in from item in original.InvoiceData().A
                                                                 where !item.ba() && item.aA != Guid.Empty
                                                                 select item)
            {
                bool flag9 = data.InvoiceRecords().ContainsKey(contact.A);
                if (flag9)
                {
                    bool flag10 = flags.FlagOne() || (data.InvoiceRecords()[contact.A].ba() && addedContactIds.Contains(data.InvoiceRecords()[contact.A].A));
                    if (flag10)
                    {
                        bool flag11 = data.InvoiceRecords().ContainsKey(contact.aA);
                        if (flag11)
                        {
                            data.InvoiceRecords()[contact.A].aA = data.InvoiceRecords()[contact.aA].A;
                        }
                    }
                }
            }
            // A second save of the contacts writes the aA values restored above, since the rows
            // are Modified again after the earlier AcceptChanges.
            DataAccess.AddressRepository.SaveChanges(data.InvoiceData(), transaction);
            data.InvoiceData().AcceptChanges();
            flag = flags.FlagSeven();
            if (flag)
            {
                foreach (AccountDataSet.TransactionRow source in original.PaymentData().Transactions)
                {
                    // Each transaction from the file is found by its old id through Q. Only the
                    // links whose targets were imported are rewritten: m and P through debtors
                    // rows, O through item-list rows by their old id in ac, and K through registry
                    // rows.
                    AccountDataSet.TransactionRow target = (from p in data.PaymentData().Transactions
                                                            where p.Q == source.TransactionId
                                                            select p).FirstOrDefault<AccountDataSet.TransactionRow>();
                    bool flag23 = target != null;
                    if (flag23)
                    {
                        bool flag12 = flags.FlagSix();
                        if (flag12)
                        {
                            bool flag13 = !source.aP() && data.OrderRecords().ContainsKey(source.m);
                            if (flag13)
                            {
                                target.m = data.OrderRecords()[source.m].RecordId;
                            }
                            bool flag14 = !source.aR();
                            if (flag14)
                            {
                                DebtAccount.ItemListRow itemRow = (from item in data.ManagerData().A
                                                                   where item.ac == source.O
                                                                   select item).FirstOrDefault<DebtAccount.ItemListRow>();
                                bool flag15 = itemRow != null;
                                if (flag15)
                                {
                                    target.O = itemRow.A;
                                }
                            }
                            bool flag16 = !source.aT() && data.OrderRecords().ContainsKey(source.P);
                            if (flag16)
                            {
                                target.P = data.OrderRecords()[source.P].RecordId;
                            }
                        }
                        bool flag17 = !source.aK();
                        if (flag17)
                        {
                            flag = flags.FlagFour() || flags.FlagThree();
                            if (flag)
                            {
                                CreditorRegistryDataSet.CreditorRegistryRow registryRow = (from item in data.CreditorData().a
                                                                                           where item.OwnerId2 == source.K
                                                                                           select item).FirstOrDefault<CreditorRegistryDataSet.CreditorRegistryRow>();
                                bool flag18 = registryRow != null;
                                if (flag18)
                                {
                                    target.K = registryRow.Identifier;
                                }
                            }
                        }
                    }
                }
                // The transactions are saved a second time to write the links restored above.
                AppointmentSync.AccountRepository2.SaveChangesBatch(data.PaymentData(), transaction);
                data.PaymentData().Transactions.AcceptChanges();
            }
            flag = flags.FlagFour() || flags.FlagThree();
            if (flag)
            {
                foreach (CreditorRegistryDataSet.CreditorRow creditor in data.CreditorData().A)
                {
                    // A creditor's file row in original is found through GroupId, which still
                    // holds the creditor's old id.
                    CreditorRegistryDataSet.CreditorRow originalCreditor = (from item in original.CreditorData().A
                                                                            where item.A == creditor.GroupId
                                                                            select item).FirstOrDefault<CreditorRegistryDataSet.CreditorRow>();
                    // A SessionId cleared during the merge first falls back to the creditor's own
                    // new id. If the file row had one, the creditor whose old id matches it
                    // supplies its new A instead. For example, file SessionId Y becomes the new id
                    // of the creditor whose GroupId is Y.
                    bool flag19 = creditor.IsValue15Null();
                    if (flag19)
                    {
                        creditor.SessionId = creditor.A;
                        bool flag20 = originalCreditor != null && !originalCreditor.IsValue15Null();
                        if (flag20)
                        {
                            CreditorRegistryDataSet.CreditorRow creditor2 = (from item in data.CreditorData().A
                                                                             where item.GroupId == originalCreditor.SessionId
                                                                             select item).FirstOrDefault<CreditorRegistryDataSet.CreditorRow>();
                            bool flag21 = creditor2 != null;
                            if (flag21)
                            {
                                creditor.SessionId = creditor2.A;
                            }
                        }
                    }
                    // ParentId and TraceId are restored the same way from the file values of
                    // columns 17 and 16. When no matching creditor exists, the value from the
                    // merge is kept.
                    bool flag22 = originalCreditor != null;
                    if (flag22)
                    {
                        bool flag24 = !originalCreditor.IsValue17Null();
                        if (flag24)
                        {
                            CreditorRegistryDataSet.CreditorRow creditor3 = (from item in data.CreditorData().A
                                                                             where item.GroupId == originalCreditor.ParentId
                                                                             select item).FirstOrDefault<CreditorRegistryDataSet.CreditorRow>();
                            bool flag25 = creditor3 != null;
                            if (flag25)
                            {
                                creditor.ParentId = creditor3.A;
                            }
                        }
                        bool flag26 = !originalCreditor.IsValue16Null();
                        if (flag26)
                        {
                            CreditorRegistryDataSet.CreditorRow creditor4 = (from item in data.CreditorData().A
                                                                             where item.GroupId == originalCreditor.TraceId
                                                                             select item).FirstOrDefault<CreditorRegistryDataSet.CreditorRow>();
                            bool flag27 = creditor4 != null;
                            if (flag27)
                            {
                                creditor.TraceId = creditor4.A;
                            }
                        }
                    }
                }
                // The creditor table is saved at this point, before the registry-row pass.
                DataAccess.DataSetLoader2.SaveChanges(data.CreditorData(), transaction);
                foreach (CreditorRegistryDataSet.CreditorRegistryRow registryRow in data.CreditorData().a)
                {
                    // Registry rows are matched to their file rows by the old id in OwnerId2.
                    // ProfileId, AgentId, ContractId and ReferenceId3 are then resolved to the new
                    // Identifier of the registry row that had the referenced old id.
                    CreditorRegistryDataSet.CreditorRegistryRow originalRow = (from item in original.CreditorData().a
                                                                               where item.Identifier == registryRow.OwnerId2
                                                                               select item).FirstOrDefault<CreditorRegistryDataSet.CreditorRegistryRow>();
                    bool flag28 = registryRow.IsColumn36Null();
                    if (flag28)
                    {
                        registryRow.ProfileId = registryRow.Identifier;
                        bool flag29 = originalRow != null && !originalRow.IsColumn36Null();
                        if (flag29)
                        {
                            CreditorRegistryDataSet.CreditorRegistryRow registryRow3 = (from item in data.CreditorData().a
                                                                                        where item.OwnerId2 == originalRow.ProfileId
                                                                                        select item).FirstOrDefault<CreditorRegistryDataSet.CreditorRegistryRow>();
                            bool flag30 = registryRow3 != null;
                            if (flag30)
                            {
                                registryRow.ProfileId = registryRow3.Identifier;
                            }
                        }
                    }
                    bool flag31 = originalRow != null;
                    if (flag31)
                    {
                        bool flag32 = !originalRow.IsColumn38Null();
                        if (flag32)
                        {
                            CreditorRegistryDataSet.CreditorRegistryRow registryRow4 = (from item in data.CreditorData().a
                                                                                        where item.OwnerId2 == originalRow.AgentId
                                                                                        select item).FirstOrDefault<CreditorRegistryDataSet.CreditorRegistryRow>();
                            bool flag33 = registryRow4 != null;
                            if (flag33)
                            {
                                registryRow.AgentId = registryRow4.Identifier;
                            }
                        }
                        bool flag34 = !originalRow.IsColumn37Null();
                        if (flag34)
                        {
                            CreditorRegistryDataSet.CreditorRegistryRow registryRow5 = (from item in data.CreditorData().a
                                                                                        where item.OwnerId2 == originalRow.ContractId
                                                                                        select item).FirstOrDefault<CreditorRegistryDataSet.CreditorRegistryRow>();
                            bool flag35 = registryRow5 != null;
                            if (flag35)
                            {
                                registryRow.ContractId = registryRow5.Identifier;
                            }
                        }
                        bool flag36 = !originalRow.IsGroupNull();
                        if (flag36)
                        {
                            CreditorRegistryDataSet.CreditorRegistryRow registryRow6 = (from item in data.CreditorData().a
                                                                                        where item.OwnerId2 == originalRow.ReferenceId3
                                                                                        select item).FirstOrDefault<CreditorRegistryDataSet.CreditorRegistryRow>();
                            bool flag37 = registryRow6 != null;
                            if (flag37)
                            {
                                registryRow.ReferenceId3 = registryRow6.Identifier;
                            }
                        }
                    }
                }
                // The registry changes are saved here, before the third pass for the second
                // creditor row kind.
                DataAccess.AmountQueries.SaveDataSet(data.CreditorData(), transaction, null);
                foreach (CreditorRegistryDataSet.CreditorRow2 creditorRow in data.CreditorData().B)
                {
                    // The second creditor row kind is matched through TypeId, its old id.
                    // ParentId, OwnerId and SourceId move to the new RegistryId of the row whose
                    // old id they named, with ParentId falling back to the row's own new id.
                    CreditorRegistryDataSet.CreditorRow2 originalRow = (from item in original.CreditorData().B
                                                                        where item.RegistryId == creditorRow.TypeId
                                                                        select item).FirstOrDefault<CreditorRegistryDataSet.CreditorRow2>();
                    bool flag38 = creditorRow.IsColENull();
                    if (flag38)
                    {
                        creditorRow.ParentId = creditorRow.RegistryId;
                        bool flag39 = originalRow != null && !originalRow.IsColENull();
                        if (flag39)
                        {
                            CreditorRegistryDataSet.CreditorRow2 creditorRow2 = (from item in data.CreditorData().B
                                                                                 where item.TypeId == originalRow.ParentId
                                                                                 select item).FirstOrDefault<CreditorRegistryDataSet.CreditorRow2>();
                            bool flag40 = creditorRow2 != null;
                            if (flag40)
                            {
                                creditorRow.ParentId = creditorRow2.RegistryId;
                            }
                        }
                    }
                    bool flag41 = originalRow != null;
                    if (flag41)
                    {
                        bool flag42 = !originalRow.IsColFNull();
                        if (flag42)
                        {
                            CreditorRegistryDataSet.CreditorRow2 creditorRow3 = (from item in data.CreditorData().B
                                                                                 where item.TypeId == originalRow.OwnerId
                                                                                 select item).FirstOrDefault<CreditorRegistryDataSet.CreditorRow2>();
                            bool flag43 = creditorRow3 != null;
                            if (flag43)
                            {
                                creditorRow.OwnerId = creditorRow3.RegistryId;
                            }
                        }
                        bool flag44 = !originalRow.IsColeNull();
                        if (flag44)
                        {
                            CreditorRegistryDataSet.CreditorRow2 creditorRow4 = (from item in data.CreditorData().B
                                                                                 where item.TypeId == originalRow.SourceId
                                                                                 select item).FirstOrDefault<CreditorRegistryDataSet.CreditorRow2>();
                            bool flag45 = creditorRow4 != null;
                            if (flag45)
                            {
                                creditorRow.SourceId = creditorRow4.RegistryId;
                            }
                        }
                    }
                }
                DataAccess.LedgerRepository.SaveChanges(data.CreditorData(), transaction);
                foreach (CreditorRegistryDataSet.CreditorAccountRow accountRow in data.CreditorData().b)
                {
                    // Creditor account rows are matched through AccountId, their old Key. OwnerId,
                    // BranchId and ContactId are resolved to the new Key of the referenced account
                    // row, and OwnerId falls back to the row's own Key.
                    CreditorRegistryDataSet.CreditorAccountRow originalRow = (from item in original.CreditorData().b
                                                                              where item.Key == accountRow.AccountId
                                                                              select item).FirstOrDefault<CreditorRegistryDataSet.CreditorAccountRow>();
                    bool flag46 = accountRow.IsColumn5Null();
                    if (flag46)
                    {
                        accountRow.OwnerId = accountRow.Key;
                        bool flag47 = originalRow != null && !originalRow.IsColumn5Null();
                        if (flag47)
                        {
                            CreditorRegistryDataSet.CreditorAccountRow accountRow2 = (from item in data.CreditorData().b
                                                                                      where item.AccountId == originalRow.OwnerId
                                                                                      select item).FirstOrDefault<CreditorRegistryDataSet.CreditorAccountRow>();
                            bool flag48 = accountRow2 != null;
                            if (flag48)
                            {
                                accountRow.OwnerId = accountRow2.Key;
                            }
                        }
                    }
                    bool flag49 = originalRow != null;
                    if (flag49)
                    {
                        bool flag50 = !originalRow.IsColumn7Null();
                        if (flag50)
                        {
                            CreditorRegistryDataSet.CreditorAccountRow accountRow3 = (from item in data.CreditorData().b
                                                                                      where item.AccountId == originalRow.BranchId
                                                                                      select item).FirstOrDefault<CreditorRegistryDataSet.CreditorAccountRow>();
                            bool flag51 = accountRow3 != null;
                            if (flag51)
                            {
                                accountRow.BranchId = accountRow3.Key;
                            }
                        }
                        bool flag52 = !originalRow.IsColumn6Null();
                        if (flag52)
                        {
                            CreditorRegistryDataSet.CreditorAccountRow accountRow4 = (from item in data.CreditorData().b
                                                                                      where item.AccountId == originalRow.ContactId
                                                                                      select item).FirstOrDefault<CreditorRegistryDataSet.CreditorAccountRow>();
                            bool flag53 = accountRow4 != null;
                            if (flag53)
                            {
                                accountRow.ContactId = accountRow4.Key;
                            }
                        }
                    }
                }
                // The four repository calls run in the same order as in the first pass, each one
                // following one table's restore loop. A single AcceptChanges at the end then
                // clears the whole creditor dataset.
                DataAccess.DataGateway.SaveChanges(data.CreditorData(), transaction);
                data.CreditorData().AcceptChanges();
            }
            flag = flags.FlagSix();
            if (flag)
            {
                // This restores each category's parent link e. When both the category's file id
                // and its parent's file id appear in TradeRecords, the surviving category receives
                // the surviving parent's new id. A parent that was matched to a stored category
                // resolves to that stored id.
                foreach (ItemGroup.AssetCategoryRow category in from item in original.TradeData().A
                                                                where !item.O() && item.e != Guid.Empty
                                                                select item)
                {
                    bool flag54 = data.TradeRecords().ContainsKey(category.A) && data.TradeRecords().ContainsKey(category.e);
                    if (flag54)
                    {
                        data.TradeRecords()[category.A].e = data.TradeRecords()[category.e].A;
                    }
                }
                DataAccess.BalanceRepository.SaveChanges(data.TradeData(), transaction);
                data.TradeData().AcceptChanges();
            }
            flag = flags.FlagEight();
            if (flag)
            {
                // Incoming rows regain their link to mail-out rows through ContractRecords. The
                // loop after the next save gives mail-out rows their ContactId back through
                // BankRecords, so the links between the two tables are written only after both
                // have been inserted.
                foreach (IncomingMailDataSet.IncomingMailRow incomingRow in from item in original.BankData().A
                                                                            where !item.W() && item.f != Guid.Empty
                                                                            select item)
                {
                    bool flag55 = data.BankRecords().ContainsKey(incomingRow.A) && data.ContractRecords().ContainsKey(incomingRow.f);
                    if (flag55)
                    {
                        data.BankRecords()[incomingRow.A].f = data.ContractRecords()[incomingRow.f].Id;
                    }
                }
                AppointmentSync.DocumentRepository.SaveModifiedDocuments(data.BankData(), transaction);
                data.BankData().AcceptChanges();
                foreach (MailOutDataSet.MailOutRow mailOutRow in from item in original.ContractData().MailOutTable
                                                                 where !item.IsContactIdNull() && item.ContactId != Guid.Empty
                                                                 select item)
                {
                    bool flag56 = data.ContractRecords().ContainsKey(mailOutRow.Id) && data.BankRecords().ContainsKey(mailOutRow.ContactId);
                    if (flag56)
                    {
                        data.ContractRecords()[mailOutRow.Id].ContactId = data.BankRecords()[mailOutRow.ContactId].A;
                    }
                }
                DataAccess.RecordRepository3.SaveAllChanges(data.ContractData(), transaction);
                data.InvoiceData().AcceptChanges();
            }
            flag = flags.FlagSix() && flags.FlagThree();
            if (flag)
            {
                // Claim rows are saved after the item-list and registry rows they were re-pointed
                // to have been inserted.
                ClaimRepository.SaveClaims(data.ReferenceData(), transaction);
                data.ReferenceData().AcceptChanges();
            }
            // Procedure items are inserted last and without any flag.
            new Reporting2.DebtorFamilyRepository(DbConnectionManager.Connection).InsertAdded(data.ProcedureData(), transaction);
            data.ProcedureData().AcceptChanges();
        }
    }
}
