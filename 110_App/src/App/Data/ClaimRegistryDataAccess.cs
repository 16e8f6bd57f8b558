/*
 * Builds and holds the SQL commands for a data adapter over a registry of claims. Each property
 * wraps one IDbCommand field. The constructor passes the connection to DataSync.AdapterBase and
 * then runs BuildCommands, which creates every command once through CreateCommand2. The command
 * text comes from StringTable entries, in places joined with the static suffixes below,
 * ClaimQueryConstants fragments, or pieces chosen by DbConnectionManager.GetConnectionKind. Only a
 * handful of commands get parameters during construction. The three Build...Query methods at the
 * end create a command on every call and bind a Guid value to it.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Text;
using System.Data;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using App.Data2;
using App.Data4;
using App.Resources;

namespace App.Data
{
    /// <summary>
    /// Marked visible to COM. The class derives from DataSync.AdapterBase and redeclares four of
    /// its command properties with new members that point at different fields, so which command a
    /// caller reaches depends on the type it holds the object as.
    /// </summary>
    [ComVisible(true)]
    public class ClaimRegistryDataAccess : DataSync.AdapterBase
    {
        /// <summary>
        /// Backs the SelectCommand property declared in this class, not base.SelectCommand.
        /// BuildCommands fills this field from StringTable.DJV(), and fills base.SelectCommand
        /// separately from StringTable.Djc().
        /// </summary>
        private System.Data.IDbCommand _selectByQueueCommand;

        /// <summary>
        /// Backs this class's InsertCommand property. It holds penaltyQueryTemplate formatted with
        /// 3, while the parameterized insert built in BuildCommands lives in base.InsertCommand.
        /// </summary>
        private System.Data.IDbCommand _selectWithPenaltyCommand;

        /// <summary>
        /// Backs this class's UpdateCommand property and holds penaltyQueryTemplate formatted with
        /// 10. base.UpdateCommand is a different, parameterized command.
        /// </summary>
        private System.Data.IDbCommand _selectWithPenaltyCommand2;

        /// <summary>
        /// Backs this class's DeleteCommand property and holds penaltyQueryTemplate formatted with
        /// 43. base.DeleteCommand is a separate command with one Guid parameter.
        /// </summary>
        private System.Data.IDbCommand _selectWithPenaltyCommandOutOfRegistryThird;

        /// <summary>
        /// Holds penaltyQueryTemplate formatted with 44, the fourth of the five commands built from
        /// that template.
        /// </summary>
        private System.Data.IDbCommand _selectWithPenaltyCommandOutOfRegistryFourth;

        /// <summary>
        /// Holds penaltyQueryTemplate formatted with 50, the last of the template's five variants.
        /// </summary>
        private System.Data.IDbCommand _selectWithPenaltyCommandPriorLiquidationQuota;

        private System.Data.IDbCommand _selectByCreditorCommand;

        private System.Data.IDbCommand _selectQueueByCreditorCommand;

        private System.Data.IDbCommand _selectAllFirstSecondPartsCommand;

        private System.Data.IDbCommand _selectWithGroupClaimsFirstSecondPartsCommand;

        private System.Data.IDbCommand _selectAllForBuildingAssemblyCommand;

        private System.Data.IDbCommand _selectWithGroupClaimsForBuildingAssemblyCommand;

        private System.Data.IDbCommand _selectByCreditorAllCommand;

        private System.Data.IDbCommand _selectByQueueAllCommand;

        private System.Data.IDbCommand _selectByDeptorAndQueueAllCommand;

        private System.Data.IDbCommand _selectCurrentCommand;

        private System.Data.IDbCommand _selectBuildingsCommand;

        private System.Data.IDbCommand _selectByIdBuildingsCommand;

        private System.Data.IDbCommand _selectCountByBuildingCommand;

        private System.Data.IDbCommand _selectCreditorsByBuildingCommand;

        private System.Data.IDbCommand _selectByCreditorForBuildingsCommand;

        private System.Data.IDbCommand _selectBuildingsByIdBuildingCommand;

        private System.Data.IDbCommand _selectNextNumberCommand;

        private System.Data.IDbCommand _selectNextNumberForOutOfRegisterCommand;

        private System.Data.IDbCommand _selectNextNumberForPriorLiquidationQuotaCommand;

        private System.Data.IDbCommand _selectNextNumberForBuilding;

        private System.Data.IDbCommand _selectNextNumberLineCommand;

        private System.Data.IDbCommand _selectCreditorNumberCommand;

        private System.Data.IDbCommand _selectCreditorNumberForBuildingCommand;

        private System.Data.IDbCommand _selectCreditorNumberOutOfRegister;

        private System.Data.IDbCommand _selectCreditorNumberPriorLiquidationQuota;

        private System.Data.IDbCommand _selectCountByDeptorCommand;

        private System.Data.IDbCommand _selectCountByCreditorCommand;

        private System.Data.IDbCommand _selectAllCreditorListQ3Command;

        private System.Data.IDbCommand _selectWithNoClaimCommand;

        private System.Data.IDbCommand _selectAllByRegistryCommand;

        private System.Data.IDbCommand _selectIncludedByQueuePartAndDate;

        private System.Data.IDbCommand _selectCountIncludedThirdQueueByDate;

        private System.Data.IDbCommand _selectCountIncludedForBuildingAssembly;

        private System.Data.IDbCommand _selectIncludedBuildingByDate;

        private System.Data.IDbCommand _selectCountIncludedForBuildingId;

        private System.Data.IDbCommand _updateAuthorCommand;

        private System.Data.IDbCommand _updateIsRootCommand;

        private System.Data.IDbCommand _updatePrevNextToNullForAllCommand;

        private System.Data.IDbCommand _updateLinksToNullForAllCommand;

        private System.Data.IDbCommand _updatePrevCommand;

        private System.Data.IDbCommand _updateQueueCommand;

        private System.Data.IDbCommand _updateQueueAndPartCommand;

        private System.Data.IDbCommand _deleteArchByRootId;

        private System.Data.IDbCommand _deleteWithNoClaimCommand;

        private System.Data.IDbCommand _selectAllByManProcIdCommand;

        private System.Data.IDbCommand _selectAllByManProcIdWithoutCurrentCommand;

        private System.Data.IDbCommand _selectRegistryByContactIdCommand;

        private System.Data.IDbCommand _selectRegistryByBuildingAndContactIdCommand;

        private System.Data.IDbCommand _selectByGroupIdWithoutCurrentCommand;

        private System.Data.IDbCommand _updateDateInAndNumberCommand;

        private System.Data.IDbCommand _selectByManProcIdAndContactId;

        private System.Data.IDbCommand _updateIsMovedCommand;

        private System.Data.IDbCommand _updatePrevNextRootBuildingIdToNull;

        private System.Data.IDbCommand _selectNotIncludedCreditorsInQueueCommand;

        /// <summary>
        /// Matches rows whose root_id equals their own registry_id under the alias CR. Because it
        /// is a const, its text is copied into any assembly compiled against it, so a change only
        /// reaches those assemblies after they are rebuilt.
        /// </summary>
        public const string RootRegistryJoinClause = "CR.root_id=CR.registry_id";

        /// <summary>
        /// Computed once at type initialization by formatting a StringTable template with the
        /// arguments 41 and 44. BuildCommands appends it to the DJZ() and Dja() heads for the two
        /// out-of-register commands. It is a mutable public static read only while commands are
        /// built, so reassigning it affects only adapters constructed afterwards.
        /// </summary>
        public static string RootIdJoinSuffix = string.Format(StringTable.DJr(), 41, 44);

        /// <summary>
        /// Formatted once with the argument 50. It is appended to the DJZ() and Dja() heads to form
        /// the two PriorLiquidationQuota number commands, and is read only when an adapter is
        /// constructed.
        /// </summary>
        public static string ClaimsSuffix = string.Format(StringTable.DJS(), 50);

        /// <summary>
        /// Formatted once with the argument 11. It is the suffix for SelectNextNumberCommand and
        /// SelectCreditorNumberCommand, read only when an adapter is constructed.
        /// </summary>
        public static string PartsSuffix = string.Format(StringTable.DJs(), 11);

        /// <summary>
        /// The text of StringTable.DJT() followed by "100", since Conversions.ToString(100) yields
        /// "100". It is evaluated once, when the type is initialized.
        /// </summary>
        public static string CountLimitClause = StringTable.DJT() + Conversions.ToString(100);

        /// <summary>
        /// A shared format string for five commands. BuildCommands formats it with 3, 10, 43, 44
        /// and 50, in that order, to fill this class's InsertCommand, UpdateCommand and
        /// DeleteCommand and the OutOfRegistryFourth and PriorLiquidationQuota properties.
        /// </summary>
        private static string penaltyQueryTemplate = StringTable.DJt();

        /// <summary>
        /// The leading text of SelectBuildingsCommand, SelectCreditorsByBuildingCommand and
        /// SelectBuildingsByIdBuildingCommand, each of which also ends in ClaimQueryConstants.lmr.
        /// </summary>
        private static string registryQueryPrefix = StringTable.DJU();

        /// <summary>
        /// Declared new, so it hides AdapterBase.SelectCommand. Code holding a
        /// ClaimRegistryDataAccess reaches _selectByQueueCommand, while code holding an
        /// AdapterBase, and the base.SelectCommand assignment in BuildCommands, reaches the base
        /// property instead.
        /// </summary>
        internal new virtual System.Data.IDbCommand SelectCommand
        {
            get
            {
                return _selectByQueueCommand;
            }
            // MethodImplOptions.Synchronized on an instance setter makes each assignment take a
            // lock on this instance. Every setter in the class carries the attribute; no getter
            // does.
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _selectByQueueCommand = value;
            }
        }

        /// <summary>
        /// Also hides the base member of the same name and returns the penalty-template command
        /// formatted with 3. The insert with thirty parameters prepared in BuildCommands is
        /// reachable only as base.InsertCommand.
        /// </summary>
        internal new virtual System.Data.IDbCommand InsertCommand
        {
            get
            {
                return _selectWithPenaltyCommand;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _selectWithPenaltyCommand = value;
            }
        }

        /// <summary>
        /// Hides the base UpdateCommand and exposes the penalty-template command formatted with 10.
        /// The parameterized update is base.UpdateCommand.
        /// </summary>
        internal new virtual System.Data.IDbCommand UpdateCommand
        {
            get
            {
                return _selectWithPenaltyCommand2;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _selectWithPenaltyCommand2 = value;
            }
        }

        /// <summary>
        /// Hides the base DeleteCommand and exposes the penalty-template command formatted with 43.
        /// The delete with one Guid parameter built in BuildCommands is base.DeleteCommand.
        /// </summary>
        internal new virtual System.Data.IDbCommand DeleteCommand
        {
            get
            {
                return _selectWithPenaltyCommandOutOfRegistryThird;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _selectWithPenaltyCommandOutOfRegistryThird = value;
            }
        }

        /// <summary>
        /// Filled once from the penalty template. BuildCommands adds no parameters to it, and it
        /// does not hide any base member.
        /// </summary>
        internal virtual System.Data.IDbCommand SelectWithPenaltyCommandOutOfRegistryFourth
        {
            get
            {
                return _selectWithPenaltyCommandOutOfRegistryFourth;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _selectWithPenaltyCommandOutOfRegistryFourth = value;
            }
        }

        /// <summary>
        /// Filled from the penalty template with 50, the same argument that ClaimsSuffix is
        /// formatted with. No parameters are added during construction.
        /// </summary>
        internal virtual System.Data.IDbCommand SelectWithPenaltyCommandPriorLiquidationQuota
        {
            get
            {
                return _selectWithPenaltyCommandPriorLiquidationQuota;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _selectWithPenaltyCommandPriorLiquidationQuota = value;
            }
        }

        /// <summary>
        /// Built from StringTable.DJv() alone, with no parameters added in BuildCommands.
        /// </summary>
        internal virtual System.Data.IDbCommand SelectByCreditorCommand
        {
            get
            {
                return _selectByCreditorCommand;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _selectByCreditorCommand = value;
            }
        }

        /// <summary>
        /// Built from StringTable.DJW(). It receives no parameters at construction.
        /// </summary>
        internal virtual System.Data.IDbCommand SelectQueueByCreditorCommand
        {
            get
            {
                return _selectQueueByCreditorCommand;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _selectQueueByCreditorCommand = value;
            }
        }

        /// <summary>
        /// Built from StringTable.DJw(). Its sibling SelectWithGroupClaimsFirstSecondPartsCommand
        /// is built from StringTable.DJX(), and neither gets parameters here.
        /// </summary>
        internal virtual System.Data.IDbCommand SelectAllFirstSecondPartsCommand
        {
            get
            {
                return _selectAllFirstSecondPartsCommand;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _selectAllFirstSecondPartsCommand = value;
            }
        }

        /// <summary>
        /// Built from StringTable.DJX() with no parameters added at construction.
        /// </summary>
        internal virtual System.Data.IDbCommand SelectWithGroupClaimsFirstSecondPartsCommand
        {
            get
            {
                return _selectWithGroupClaimsFirstSecondPartsCommand;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _selectWithGroupClaimsFirstSecondPartsCommand = value;
            }
        }

        /// <summary>
        /// Built from StringTable.DJx(). The WithGroupClaims variant below uses StringTable.DJY().
        /// </summary>
        internal virtual System.Data.IDbCommand SelectAllForBuildingAssemblyCommand
        {
            get
            {
                return _selectAllForBuildingAssemblyCommand;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _selectAllForBuildingAssemblyCommand = value;
            }
        }

        /// <summary>
        /// Built from StringTable.DJY() with no parameters added at construction.
        /// </summary>
        internal virtual System.Data.IDbCommand SelectWithGroupClaimsForBuildingAssemblyCommand
        {
            get
            {
                return _selectWithGroupClaimsForBuildingAssemblyCommand;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _selectWithGroupClaimsForBuildingAssemblyCommand = value;
            }
        }

        /// <summary>
        /// Internal like the creditor query above. It is built from StringTable.DJy() with no
        /// parameters.
        /// </summary>
        internal virtual System.Data.IDbCommand SelectByCreditorAllCommand
        {
            get
            {
                return _selectByCreditorAllCommand;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _selectByCreditorAllCommand = value;
            }
        }

        /// <summary>
        /// Public from here on for most commands. It is built from StringTable.DjD() and given no
        /// parameters in BuildCommands.
        /// </summary>
        public virtual System.Data.IDbCommand SelectByQueueAllCommand
        {
            get
            {
                return _selectByQueueAllCommand;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _selectByQueueAllCommand = value;
            }
        }

        /// <summary>
        /// Built from StringTable.Djd() with no parameters added at construction.
        /// </summary>
        public virtual System.Data.IDbCommand SelectByDeptorAndQueueAllCommand
        {
            get
            {
                return _selectByDeptorAndQueueAllCommand;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _selectByDeptorAndQueueAllCommand = value;
            }
        }

        /// <summary>
        /// The only command that includes ClaimQueryConstants.lmq, placed between StringTable.DjE()
        /// and StringTable.Dje().
        /// </summary>
        public virtual System.Data.IDbCommand SelectCurrentCommand
        {
            get
            {
                return _selectCurrentCommand;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _selectCurrentCommand = value;
            }
        }

        /// <summary>
        /// Composed of registryQueryPrefix, StringTable.DHG() and ClaimQueryConstants.lmr, in that
        /// order.
        /// </summary>
        public virtual System.Data.IDbCommand SelectBuildingsCommand
        {
            get
            {
                return _selectBuildingsCommand;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _selectBuildingsCommand = value;
            }
        }

        /// <summary>
        /// Composed of StringTable.DjF() followed by ClaimQueryConstants.lmr, without
        /// registryQueryPrefix.
        /// </summary>
        public virtual System.Data.IDbCommand SelectByIdBuildingsCommand
        {
            get
            {
                return _selectByIdBuildingsCommand;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _selectByIdBuildingsCommand = value;
            }
        }

        /// <summary>
        /// Built from StringTable.DjG() alone. Unlike the other building queries, it has no
        /// ClaimQueryConstants.lmr tail.
        /// </summary>
        internal virtual System.Data.IDbCommand SelectCountByBuildingCommand
        {
            get
            {
                return _selectCountByBuildingCommand;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _selectCountByBuildingCommand = value;
            }
        }

        /// <summary>
        /// Composed of registryQueryPrefix, StringTable.Djf() and ClaimQueryConstants.lmr.
        /// </summary>
        public virtual System.Data.IDbCommand SelectCreditorsByBuildingCommand
        {
            get
            {
                return _selectCreditorsByBuildingCommand;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _selectCreditorsByBuildingCommand = value;
            }
        }

        /// <summary>
        /// Composed of StringTable.Djg() and ClaimQueryConstants.lmr.
        /// </summary>
        public virtual System.Data.IDbCommand SelectByCreditorForBuildingsCommand
        {
            get
            {
                return _selectByCreditorForBuildingsCommand;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _selectByCreditorForBuildingsCommand = value;
            }
        }

        /// <summary>
        /// The third command that starts with registryQueryPrefix, followed by StringTable.DjH()
        /// and ClaimQueryConstants.lmr.
        /// </summary>
        public virtual System.Data.IDbCommand SelectBuildingsByIdBuildingCommand
        {
            get
            {
                return _selectBuildingsByIdBuildingCommand;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _selectBuildingsByIdBuildingCommand = value;
            }
        }

        /// <summary>
        /// StringTable.DJZ() plus PartsSuffix. The two commands that follow share the same head and
        /// differ only in their suffix.
        /// </summary>
        internal virtual System.Data.IDbCommand SelectNextNumberCommand
        {
            get
            {
                return _selectNextNumberCommand;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _selectNextNumberCommand = value;
            }
        }

        /// <summary>
        /// StringTable.DJZ() plus RootIdJoinSuffix.
        /// </summary>
        internal virtual System.Data.IDbCommand SelectNextNumberForOutOfRegisterCommand
        {
            get
            {
                return _selectNextNumberForOutOfRegisterCommand;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _selectNextNumberForOutOfRegisterCommand = value;
            }
        }

        /// <summary>
        /// StringTable.DJZ() plus ClaimsSuffix.
        /// </summary>
        internal virtual System.Data.IDbCommand SelectNextNumberForPriorLiquidationQuotaCommand
        {
            get
            {
                return _selectNextNumberForPriorLiquidationQuotaCommand;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _selectNextNumberForPriorLiquidationQuotaCommand = value;
            }
        }

        /// <summary>
        /// Built from StringTable.DJz() alone rather than from the shared DJZ() head.
        /// </summary>
        internal virtual System.Data.IDbCommand SelectNextNumberForBuilding
        {
            get
            {
                return _selectNextNumberForBuilding;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _selectNextNumberForBuilding = value;
            }
        }

        /// <summary>
        /// Built from StringTable.DjA() with no parameters added at construction.
        /// </summary>
        internal virtual System.Data.IDbCommand SelectNextNumberLineCommand
        {
            get
            {
                return _selectNextNumberLineCommand;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _selectNextNumberLineCommand = value;
            }
        }

        /// <summary>
        /// StringTable.Dja() plus PartsSuffix, the same suffix SelectNextNumberCommand uses.
        /// </summary>
        internal virtual System.Data.IDbCommand SelectCreditorNumberCommand
        {
            get
            {
                return _selectCreditorNumberCommand;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _selectCreditorNumberCommand = value;
            }
        }

        /// <summary>
        /// Built from StringTable.DjB() alone, outside the Dja() suffix family.
        /// </summary>
        internal virtual System.Data.IDbCommand SelectCreditorNumberForBuildingCommand
        {
            get
            {
                return _selectCreditorNumberForBuildingCommand;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _selectCreditorNumberForBuildingCommand = value;
            }
        }

        /// <summary>
        /// StringTable.Dja() plus RootIdJoinSuffix.
        /// </summary>
        internal virtual System.Data.IDbCommand SelectCreditorNumberOutOfRegister
        {
            get
            {
                return _selectCreditorNumberOutOfRegister;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _selectCreditorNumberOutOfRegister = value;
            }
        }

        /// <summary>
        /// StringTable.Dja() plus ClaimsSuffix.
        /// </summary>
        internal virtual System.Data.IDbCommand SelectCreditorNumberPriorLiquidationQuota
        {
            get
            {
                return _selectCreditorNumberPriorLiquidationQuota;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _selectCreditorNumberPriorLiquidationQuota = value;
            }
        }

        /// <summary>
        /// Built from StringTable.Djb() with no parameters.
        /// </summary>
        internal virtual System.Data.IDbCommand SelectCountByDeptorCommand
        {
            get
            {
                return _selectCountByDeptorCommand;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _selectCountByDeptorCommand = value;
            }
        }

        /// <summary>
        /// Built from StringTable.DjC() with no parameters.
        /// </summary>
        internal virtual System.Data.IDbCommand SelectCountByCreditorCommand
        {
            get
            {
                return _selectCountByCreditorCommand;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _selectCountByCreditorCommand = value;
            }
        }

        internal virtual System.Data.IDbCommand SelectAllCreditorListQ3Command
        {
            get
            {
                return _selectAllCreditorListQ3Command;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _selectAllCreditorListQ3Command = value;
            }
        }

        /// <summary>
        /// Built from StringTable.Djh(). The matching delete, DeleteWithNoClaimCommand, is built
        /// from StringTable.DKa().
        /// </summary>
        public virtual System.Data.IDbCommand SelectWithNoClaimCommand
        {
            get
            {
                return _selectWithNoClaimCommand;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _selectWithNoClaimCommand = value;
            }
        }

        /// <summary>
        /// Built from StringTable.DjI() with no parameters added at construction.
        /// </summary>
        public virtual System.Data.IDbCommand SelectAllByRegistryCommand
        {
            get
            {
                return _selectAllByRegistryCommand;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _selectAllByRegistryCommand = value;
            }
        }

        /// <summary>
        /// Built from StringTable.DjK() with no parameters added at construction.
        /// </summary>
        public virtual System.Data.IDbCommand SelectIncludedByQueuePartAndDate
        {
            get
            {
                return _selectIncludedByQueuePartAndDate;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _selectIncludedByQueuePartAndDate = value;
            }
        }

        /// <summary>
        /// Built from StringTable.Djk() with no parameters added at construction.
        /// </summary>
        public virtual System.Data.IDbCommand SelectCountIncludedThirdQueueByDate
        {
            get
            {
                return _selectCountIncludedThirdQueueByDate;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _selectCountIncludedThirdQueueByDate = value;
            }
        }

        /// <summary>
        /// Built from StringTable.DjL() with no parameters added at construction.
        /// </summary>
        public virtual System.Data.IDbCommand SelectCountIncludedForBuildingAssembly
        {
            get
            {
                return _selectCountIncludedForBuildingAssembly;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _selectCountIncludedForBuildingAssembly = value;
            }
        }

        /// <summary>
        /// Built from StringTable.Djl() with no parameters added at construction.
        /// </summary>
        public virtual System.Data.IDbCommand SelectIncludedBuildingByDate
        {
            get
            {
                return _selectIncludedBuildingByDate;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _selectIncludedBuildingByDate = value;
            }
        }

        /// <summary>
        /// Built from StringTable.DjM() with no parameters added at construction.
        /// </summary>
        public virtual System.Data.IDbCommand SelectCountIncludedForBuildingId
        {
            get
            {
                return _selectCountIncludedForBuildingId;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _selectCountIncludedForBuildingId = value;
            }
        }

        /// <summary>
        /// Built from StringTable.Djv(). It gets two Guid parameters, apE and wK, whose fifth
        /// AddSizedParameter arguments are tP and LocalText698 rather than the parameter names.
        /// </summary>
        internal virtual System.Data.IDbCommand UpdateAuthorCommand
        {
            get
            {
                return _updateAuthorCommand;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _updateAuthorCommand = value;
            }
        }

        /// <summary>
        /// Built from StringTable.Djw(). It receives no parameters during construction.
        /// </summary>
        public virtual System.Data.IDbCommand UpdateIsRootCommand
        {
            get
            {
                return _updateIsRootCommand;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _updateIsRootCommand = value;
            }
        }

        /// <summary>
        /// Built from StringTable.DjY() with one Guid parameter, aFo, whose fifth argument is aHX.
        /// DeleteArchByRootId uses the same pair.
        /// </summary>
        public virtual System.Data.IDbCommand UpdatePrevNextToNullForAllCommand
        {
            get
            {
                return _updatePrevNextToNullForAllCommand;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _updatePrevNextToNullForAllCommand = value;
            }
        }

        /// <summary>
        /// Built from StringTable.Djy() with one Guid parameter, LocalText649, whose fifth argument
        /// is CachedString747. LocalText649 is also the parameter name the three Build...Query
        /// methods bind.
        /// </summary>
        public virtual System.Data.IDbCommand UpdateLinksToNullForAllCommand
        {
            get
            {
                return _updateLinksToNullForAllCommand;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _updateLinksToNullForAllCommand = value;
            }
        }

        /// <summary>
        /// The only command whose text depends on the provider: StringTable.DjX() under OleDb and
        /// StringTable.Djx() under Npgsql. Any other connection kind stops construction before this
        /// property is set.
        /// </summary>
        public virtual System.Data.IDbCommand UpdatePrevCommand
        {
            get
            {
                return _updatePrevCommand;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _updatePrevCommand = value;
            }
        }

        /// <summary>
        /// Built from StringTable.DjZ() with no parameters added at construction.
        /// </summary>
        public virtual System.Data.IDbCommand UpdateQueueCommand
        {
            get
            {
                return _updateQueueCommand;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _updateQueueCommand = value;
            }
        }

        /// <summary>
        /// Built from StringTable.Djz() with no parameters added at construction.
        /// </summary>
        public virtual System.Data.IDbCommand UpdateQueueAndPartCommand
        {
            get
            {
                return _updateQueueAndPartCommand;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _updateQueueAndPartCommand = value;
            }
        }

        /// <summary>
        /// Built from StringTable.DKA() with the Guid parameter aFo and fifth argument aHX, the
        /// same as UpdatePrevNextToNullForAllCommand.
        /// </summary>
        public virtual System.Data.IDbCommand DeleteArchByRootId
        {
            get
            {
                return _deleteArchByRootId;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _deleteArchByRootId = value;
            }
        }

        /// <summary>
        /// Built from StringTable.DKa() with no parameters added at construction.
        /// </summary>
        public virtual System.Data.IDbCommand DeleteWithNoClaimCommand
        {
            get
            {
                return _deleteWithNoClaimCommand;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _deleteWithNoClaimCommand = value;
            }
        }

        /// <summary>
        /// Built from StringTable.Dji(). The WithoutCurrent variant uses StringTable.DjJ().
        /// </summary>
        public virtual System.Data.IDbCommand SelectAllByManProcIdCommand
        {
            get
            {
                return _selectAllByManProcIdCommand;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _selectAllByManProcIdCommand = value;
            }
        }

        /// <summary>
        /// Built from StringTable.DjJ() with no parameters added at construction.
        /// </summary>
        public virtual System.Data.IDbCommand SelectAllByManProcIdWithoutCurrentCommand
        {
            get
            {
                return _selectAllByManProcIdWithoutCurrentCommand;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _selectAllByManProcIdWithoutCurrentCommand = value;
            }
        }

        /// <summary>
        /// Built from StringTable.DjN() with no parameters added at construction.
        /// </summary>
        public virtual System.Data.IDbCommand SelectRegistryByContactIdCommand
        {
            get
            {
                return _selectRegistryByContactIdCommand;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _selectRegistryByContactIdCommand = value;
            }
        }

        /// <summary>
        /// Built from StringTable.Djm() with no parameters added at construction.
        /// </summary>
        public virtual System.Data.IDbCommand SelectRegistryByBuildingAndContactIdCommand
        {
            get
            {
                return _selectRegistryByBuildingAndContactIdCommand;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _selectRegistryByBuildingAndContactIdCommand = value;
            }
        }

        /// <summary>
        /// Built from StringTable.Djn() with no parameters added at construction.
        /// </summary>
        public virtual System.Data.IDbCommand SelectByGroupIdWithoutCurrentCommand
        {
            get
            {
                return _selectByGroupIdWithoutCurrentCommand;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _selectByGroupIdWithoutCurrentCommand = value;
            }
        }

        /// <summary>
        /// Built from StringTable.DKB() with no parameters added at construction.
        /// </summary>
        public virtual System.Data.IDbCommand UpdateDateInAndNumberCommand
        {
            get
            {
                return _updateDateInAndNumberCommand;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _updateDateInAndNumberCommand = value;
            }
        }

        /// <summary>
        /// Built from StringTable.Djj(). It has no Command suffix in its name, but it holds a
        /// command like the others.
        /// </summary>
        public virtual System.Data.IDbCommand SelectByManProcIdAndContactId
        {
            get
            {
                return _selectByManProcIdAndContactId;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _selectByManProcIdAndContactId = value;
            }
        }

        /// <summary>
        /// Built from StringTable.DKb() with no parameters added at construction.
        /// </summary>
        public virtual System.Data.IDbCommand UpdateIsMovedCommand
        {
            get
            {
                return _updateIsMovedCommand;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _updateIsMovedCommand = value;
            }
        }

        /// <summary>
        /// Built from StringTable.DKC() with one Guid parameter, WX, whose fifth argument is
        /// LocalText697. This is the same pair base.DeleteCommand uses.
        /// </summary>
        public virtual System.Data.IDbCommand UpdatePrevNextRootBuildingIdToNull
        {
            get
            {
                return _updatePrevNextRootBuildingIdToNull;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _updatePrevNextRootBuildingIdToNull = value;
            }
        }

        /// <summary>
        /// Built from StringTable.DjO() with no parameters added at construction.
        /// </summary>
        public virtual System.Data.IDbCommand SelectNotIncludedCreditorsInQueueCommand
        {
            get
            {
                return _selectNotIncludedCreditorsInQueueCommand;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _selectNotIncludedCreditorsInQueueCommand = value;
            }
        }

        /// <summary>
        /// Returns StringTable.cFb() for an OleDb connection and StringTable.cFC() for every other
        /// kind. Interaction.IIf evaluates both StringTable calls before choosing and returns an
        /// object, which is why Conversions.ToString wraps it. Used inside the base insert and
        /// update text.
        /// </summary>
        private string FirstProviderFragment()
        {
            return Conversions.ToString(Interaction.IIf(DbConnectionManager.GetConnectionKind(Connection) == DbConnectionManager.ConnectionKind.OleDb, StringTable.cFb(), StringTable.cFC()));
        }

        /// <summary>
        /// Same OleDb test as FirstProviderFragment, choosing StringTable.cNh() or
        /// StringTable.CachedString16413(). Any non-OleDb kind gets the second string; this helper
        /// does not reject unsupported providers.
        /// </summary>
        private string SecondProviderFragment()
        {
            return Conversions.ToString(Interaction.IIf(DbConnectionManager.GetConnectionKind(Connection) == DbConnectionManager.ConnectionKind.OleDb, StringTable.cNh(), StringTable.CachedString16413()));
        }

        /// <summary>
        /// The connection is passed by reference straight through to the base constructor. All
        /// commands are built before the constructor returns, so a connection kind that is neither
        /// OleDb nor Npgsql makes construction throw NotSupportedException.
        /// </summary>
        public ClaimRegistryDataAccess(ref System.Data.IDbConnection connection)
            : base(ref connection)
        {
            // BuildCommands reads Connection and DataAdapter, which come from AdapterBase, so it
            // runs only after the base constructor.
            BuildCommands();
        }

        /// <summary>
        /// Creates every command in one pass and stores each in its property. The order matters in
        /// two places: the unqualified and base-qualified assignments of SelectCommand,
        /// InsertCommand, UpdateCommand and DeleteCommand fill different commands, and the provider
        /// check near the end can throw after the earlier commands already exist.
        /// </summary>
        private void BuildCommands()
        {
            // Adds a table mapping to the base DataAdapter, from the source table name
            // StringTable.ui() to the dataset table StringTable.aFB(), using the standard ADO.NET
            // mapping collection.
            DataAdapter.TableMappings.Add(StringTable.ui(), StringTable.aFB());
            // SecondaryCommand is a base member and is not hidden in this class.
            SecondaryCommand = CreateCommand2(StringTable.DJu());
            // Sets this class's own SelectCommand, the _selectByQueueCommand field.
            // base.SelectCommand is assigned separately further down.
            SelectCommand = CreateCommand2(StringTable.DJV());
            // The five penalty commands differ only in the number formatted into
            // penaltyQueryTemplate: 3, 10, 43, 44 and 50. The first three go to this class's
            // hiding InsertCommand, UpdateCommand and DeleteCommand properties.
            InsertCommand = CreateCommand2(string.Format(penaltyQueryTemplate, 3));
            UpdateCommand = CreateCommand2(string.Format(penaltyQueryTemplate, 10));
            DeleteCommand = CreateCommand2(string.Format(penaltyQueryTemplate, 43));
            SelectWithPenaltyCommandOutOfRegistryFourth = CreateCommand2(string.Format(penaltyQueryTemplate, 44));
            SelectWithPenaltyCommandPriorLiquidationQuota = CreateCommand2(string.Format(penaltyQueryTemplate, 50));
            SelectByCreditorCommand = CreateCommand2(StringTable.DJv());
            SelectQueueByCreditorCommand = CreateCommand2(StringTable.DJW());
            SelectAllFirstSecondPartsCommand = CreateCommand2(StringTable.DJw());
            SelectWithGroupClaimsFirstSecondPartsCommand = CreateCommand2(StringTable.DJX());
            SelectAllForBuildingAssemblyCommand = CreateCommand2(StringTable.DJx());
            SelectWithGroupClaimsForBuildingAssemblyCommand = CreateCommand2(StringTable.DJY());
            SelectByCreditorAllCommand = CreateCommand2(StringTable.DJy());
            // The next-number and creditor-number queries each use three suffixes: PartsSuffix,
            // RootIdJoinSuffix and ClaimsSuffix. For example, DJZ() plus PartsSuffix gives
            // SelectNextNumberCommand, and Dja() plus PartsSuffix gives
            // SelectCreditorNumberCommand. The static values in effect at this moment are baked
            // into the text.
            SelectNextNumberCommand = CreateCommand2(StringTable.DJZ() + PartsSuffix);
            SelectNextNumberForOutOfRegisterCommand = CreateCommand2(StringTable.DJZ() + RootIdJoinSuffix);
            SelectNextNumberForPriorLiquidationQuotaCommand = CreateCommand2(StringTable.DJZ() + ClaimsSuffix);
            SelectNextNumberForBuilding = CreateCommand2(StringTable.DJz());
            SelectNextNumberLineCommand = CreateCommand2(StringTable.DjA());
            SelectCreditorNumberCommand = CreateCommand2(StringTable.Dja() + PartsSuffix);
            SelectCreditorNumberForBuildingCommand = CreateCommand2(StringTable.DjB());
            SelectCreditorNumberOutOfRegister = CreateCommand2(StringTable.Dja() + RootIdJoinSuffix);
            SelectCreditorNumberPriorLiquidationQuota = CreateCommand2(StringTable.Dja() + ClaimsSuffix);
            SelectCountByDeptorCommand = CreateCommand2(StringTable.Djb());
            SelectCountByCreditorCommand = CreateCommand2(StringTable.DjC());
            // Unlike the unqualified assignment at the top, this fills AdapterBase's own
            // SelectCommand, the one code holding the object as its base type reaches.
            base.SelectCommand = CreateCommand2(StringTable.Djc());
            SelectByQueueAllCommand = CreateCommand2(StringTable.DjD());
            SelectByDeptorAndQueueAllCommand = CreateCommand2(StringTable.Djd());
            // ClaimQueryConstants.lmq is spliced between two StringTable pieces only for this
            // command.
            SelectCurrentCommand = CreateCommand2(StringTable.DjE() + ClaimQueryConstants.lmq + StringTable.Dje());
            // Three building queries start with registryQueryPrefix, and all five here end with
            // ClaimQueryConstants.lmr.
            SelectBuildingsCommand = CreateCommand2(registryQueryPrefix + StringTable.DHG() + ClaimQueryConstants.lmr);
            SelectByIdBuildingsCommand = CreateCommand2(StringTable.DjF() + ClaimQueryConstants.lmr);
            SelectCreditorsByBuildingCommand = CreateCommand2(registryQueryPrefix + StringTable.Djf() + ClaimQueryConstants.lmr);
            SelectCountByBuildingCommand = CreateCommand2(StringTable.DjG());
            SelectByCreditorForBuildingsCommand = CreateCommand2(StringTable.Djg() + ClaimQueryConstants.lmr);
            SelectBuildingsByIdBuildingCommand = CreateCommand2(registryQueryPrefix + StringTable.DjH() + ClaimQueryConstants.lmr);
            SelectWithNoClaimCommand = CreateCommand2(StringTable.Djh());
            SelectAllByRegistryCommand = CreateCommand2(StringTable.DjI());
            SelectAllByManProcIdCommand = CreateCommand2(StringTable.Dji());
            SelectAllByManProcIdWithoutCurrentCommand = CreateCommand2(StringTable.DjJ());
            SelectByManProcIdAndContactId = CreateCommand2(StringTable.Djj());
            SelectIncludedByQueuePartAndDate = CreateCommand2(StringTable.DjK());
            SelectCountIncludedThirdQueueByDate = CreateCommand2(StringTable.Djk());
            SelectCountIncludedForBuildingAssembly = CreateCommand2(StringTable.DjL());
            SelectIncludedBuildingByDate = CreateCommand2(StringTable.Djl());
            SelectCountIncludedForBuildingId = CreateCommand2(StringTable.DjM());
            SelectRegistryByBuildingAndContactIdCommand = CreateCommand2(StringTable.Djm());
            SelectRegistryByContactIdCommand = CreateCommand2(StringTable.DjN());
            SelectByGroupIdWithoutCurrentCommand = CreateCommand2(StringTable.Djn());
            SelectNotIncludedCreditorsInQueueCommand = CreateCommand2(StringTable.DjO());
            // The base insert text is stitched from three fixed StringTable pieces and the two
            // provider fragments, so its SQL differs between OleDb and other connections. Thirty
            // parameters follow. OleDb binds parameters by position, so under OleDb their order
            // must match the placeholders in this text.
            base.InsertCommand = CreateCommand2(StringTable.Djo() + FirstProviderFragment() + StringTable.LocalText487() + SecondProviderFragment() + StringTable.DjP());
            // Every parameter here is added without a value, with the same string as its name and
            // fifth argument. Size 0 is passed for all of them except the three String parameters
            // azq, aFj and Djp, which get 255.
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.LocalText697(), DbType.Guid, 0, StringTable.LocalText697());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.LocalText698(), DbType.Guid, 0, StringTable.LocalText698());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.aca(), DbType.Guid, 0, StringTable.aca());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.azm(), DbType.Int64, 0, StringTable.azm());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.azP(), DbType.Int64, 0, StringTable.azP());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.LocalText700(), DbType.DateTime, 0, StringTable.LocalText700());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.CachedString708(), DbType.Int16, 0, StringTable.CachedString708());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.azL(), DbType.Int16, 0, StringTable.azL());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.azq(), DbType.String, 255, StringTable.azq());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.Ks(), DbType.String, 0, StringTable.Ks());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.WD(), DbType.String, 0, StringTable.WD());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.aFJ(), DbType.String, 0, StringTable.aFJ());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.aFi(), DbType.String, 0, StringTable.aFi());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.aFK(), DbType.String, 0, StringTable.aFK());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.aFj(), DbType.String, 255, StringTable.aFj());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.CachedString747(), DbType.Guid, 0, StringTable.CachedString747());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.aHX(), DbType.Guid, 0, StringTable.aHX());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.azQ(), DbType.Guid, 0, StringTable.azQ());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.azp(), DbType.Guid, 0, StringTable.azp());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.Djp(), DbType.String, 255, StringTable.Djp());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.DjQ(), DbType.Boolean, 0, StringTable.DjQ());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.DhX(), DbType.Date, 0, StringTable.DhX());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.Djq(), DbType.String, 0, StringTable.Djq());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.DjR(), DbType.String, 0, StringTable.DjR());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.Djr(), DbType.String, 0, StringTable.Djr());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.DjS(), DbType.String, 0, StringTable.DjS());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.Djs(), DbType.String, 0, StringTable.Djs());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.DjT(), DbType.String, 0, StringTable.DjT());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.Djt(), DbType.Boolean, 0, StringTable.Djt());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.DjU(), DbType.String, 0, StringTable.DjU());
            // The update is stitched like the insert, with DfV() and DjV() as its fixed pieces. It
            // carries the same thirty parameters with the same types and sizes, but LocalText697
            // moves from first to last, so a positional provider binds it to the final
            // placeholder.
            base.UpdateCommand = CreateCommand2(StringTable.Dju() + FirstProviderFragment() + StringTable.DfV() + SecondProviderFragment() + StringTable.DjV());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.LocalText698(), DbType.Guid, 0, StringTable.LocalText698());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.aca(), DbType.Guid, 0, StringTable.aca());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.azm(), DbType.Int64, 0, StringTable.azm());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.azP(), DbType.Int64, 0, StringTable.azP());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.LocalText700(), DbType.DateTime, 0, StringTable.LocalText700());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.CachedString708(), DbType.Int16, 0, StringTable.CachedString708());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.azL(), DbType.Int16, 0, StringTable.azL());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.azq(), DbType.String, 255, StringTable.azq());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.Ks(), DbType.String, 0, StringTable.Ks());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.WD(), DbType.String, 0, StringTable.WD());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.aFJ(), DbType.String, 0, StringTable.aFJ());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.aFi(), DbType.String, 0, StringTable.aFi());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.aFK(), DbType.String, 0, StringTable.aFK());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.aFj(), DbType.String, 255, StringTable.aFj());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.CachedString747(), DbType.Guid, 0, StringTable.CachedString747());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.aHX(), DbType.Guid, 0, StringTable.aHX());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.azQ(), DbType.Guid, 0, StringTable.azQ());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.azp(), DbType.Guid, 0, StringTable.azp());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.Djp(), DbType.String, 255, StringTable.Djp());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.DjQ(), DbType.Boolean, 0, StringTable.DjQ());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.DhX(), DbType.Date, 0, StringTable.DhX());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.Djq(), DbType.String, 0, StringTable.Djq());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.DjR(), DbType.String, 0, StringTable.DjR());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.Djr(), DbType.String, 0, StringTable.Djr());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.DjS(), DbType.String, 0, StringTable.DjS());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.Djs(), DbType.String, 0, StringTable.Djs());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.DjT(), DbType.String, 0, StringTable.DjT());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.Djt(), DbType.Boolean, 0, StringTable.Djt());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.DjU(), DbType.String, 0, StringTable.DjU());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.LocalText697(), DbType.Guid, 0, StringTable.LocalText697());
            // From here on the single-purpose commands pass a fifth argument that differs from the
            // parameter name.
            UpdateAuthorCommand = CreateCommand2(StringTable.Djv());
            DbAdapterHelper.AddSizedParameter(UpdateAuthorCommand, StringTable.apE(), DbType.Guid, 0, StringTable.tP());
            DbAdapterHelper.AddSizedParameter(UpdateAuthorCommand, StringTable.wK(), DbType.Guid, 0, StringTable.LocalText698());
            // base.DeleteCommand gets one Guid parameter, WX, tied to LocalText697. LocalText697
            // is also the insert's first parameter and the update's last.
            base.DeleteCommand = CreateCommand2(StringTable.DjW());
            DbAdapterHelper.AddSizedParameter(base.DeleteCommand, StringTable.WX(), DbType.Guid, 0, StringTable.LocalText697());
            UpdateIsRootCommand = CreateCommand2(StringTable.Djw());
            // GetConnectionKind is called up to twice here. Only OleDb and Npgsql are accepted;
            // any other kind throws, which aborts the constructor even though every command above
            // has already been created.
            if (DbConnectionManager.GetConnectionKind(Connection) == DbConnectionManager.ConnectionKind.OleDb)
            {
                UpdatePrevCommand = CreateCommand2(StringTable.DjX());
            }
            else if (DbConnectionManager.GetConnectionKind(Connection) == DbConnectionManager.ConnectionKind.Npgsql)
            {
                UpdatePrevCommand = CreateCommand2(StringTable.Djx());
            }
            else
            {
                throw new NotSupportedException(StringTable.atz());
            }
            // This command and DeleteArchByRootId bind the same aFo and aHX pair.
            UpdatePrevNextToNullForAllCommand = CreateCommand2(StringTable.DjY());
            DbAdapterHelper.AddSizedParameter(UpdatePrevNextToNullForAllCommand, StringTable.aFo(), DbType.Guid, 0, StringTable.aHX());
            UpdateLinksToNullForAllCommand = CreateCommand2(StringTable.Djy());
            DbAdapterHelper.AddSizedParameter(UpdateLinksToNullForAllCommand, StringTable.LocalText649(), DbType.Guid, 0, StringTable.CachedString747());
            // UpdateQueueCommand, UpdateQueueAndPartCommand, DeleteWithNoClaimCommand,
            // UpdateDateInAndNumberCommand and UpdateIsMovedCommand get no parameters here.
            UpdateQueueCommand = CreateCommand2(StringTable.DjZ());
            UpdateQueueAndPartCommand = CreateCommand2(StringTable.Djz());
            DeleteArchByRootId = CreateCommand2(StringTable.DKA());
            DbAdapterHelper.AddSizedParameter(DeleteArchByRootId, StringTable.aFo(), DbType.Guid, 0, StringTable.aHX());
            DeleteWithNoClaimCommand = CreateCommand2(StringTable.DKa());
            UpdateDateInAndNumberCommand = CreateCommand2(StringTable.DKB());
            UpdateIsMovedCommand = CreateCommand2(StringTable.DKb());
            // The last command built reuses the WX and LocalText697 pair from base.DeleteCommand.
            UpdatePrevNextRootBuildingIdToNull = CreateCommand2(StringTable.DKC());
            DbAdapterHelper.AddSizedParameter(UpdatePrevNextRootBuildingIdToNull, StringTable.WX(), DbType.Guid, 0, StringTable.LocalText697());
        }

        /// <summary>
        /// Joins five StringTable fragments with a StringBuilder, creates a command from the result
        /// and binds the given id to LocalText649 as a Guid. Nothing is stored in a field, so each
        /// call hands the caller a new command from CreateCommand2.
        /// </summary>
        public IDbCommand BuildSelectByIdQuery(Guid id)
        {
            StringBuilder sql = new StringBuilder();
            sql.Append(StringTable.DKc());
            sql.Append(StringTable.DKD());
            sql.Append(StringTable.DKd());
            sql.Append(StringTable.DIS());
            sql.Append(StringTable.DKE());
            IDbCommand command = CreateCommand2(sql.ToString());
            // Unlike the AddSizedParameter calls in BuildCommands, this call supplies the value
            // itself, so the command is ready to run as returned.
            DbAdapterHelper.AddParameter(command, StringTable.LocalText649(), id, DbType.Guid);
            return command;
        }

        /// <summary>
        /// Identical to BuildSelectByIdQuery except for the final fragment, StringTable.DKe()
        /// instead of StringTable.DKE(). The id is bound the same way.
        /// </summary>
        public IDbCommand BuildSelectByIdAltQuery(Guid id)
        {
            StringBuilder sql = new StringBuilder();
            sql.Append(StringTable.DKc());
            sql.Append(StringTable.DKD());
            sql.Append(StringTable.DKd());
            sql.Append(StringTable.DIS());
            sql.Append(StringTable.DKe());
            IDbCommand command = CreateCommand2(sql.ToString());
            DbAdapterHelper.AddParameter(command, StringTable.LocalText649(), id, DbType.Guid);
            return command;
        }

        /// <summary>
        /// Builds its text from just two fragments, CRI() and amN(), and binds the id under the
        /// same LocalText649 name the other two builders use.
        /// </summary>
        public IDbCommand BuildSelectCountByIdQuery(Guid id)
        {
            StringBuilder sql = new StringBuilder();
            sql.Append(StringTable.CRI());
            sql.Append(StringTable.amN());
            IDbCommand command = CreateCommand2(sql.ToString());
            DbAdapterHelper.AddParameter(command, StringTable.LocalText649(), id, DbType.Guid);
            return command;
        }
    }
}
