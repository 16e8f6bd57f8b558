using System;
using System.Collections;
using System.Data;
using System.Globalization;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using AmaCore;
using App.Core2;
using App.Resources;
using AppointmentSync;
using CreditorRegistry;
using DataAccess;
using DataSync;
using OBVEVO.Domain.CreditorMeetings.Agenda;


namespace App.Data4
{
    /// <summary>
    /// Статичный класс с общими перечислениями и методами для них.
    /// </summary>
    [ComVisible(true)]
    public static partial class RecordHelper
    {
        [DllImport("kernel32.dll", EntryPoint = "GetUserDefaultLCID")]
        public static extern int GetUserDefaultLCID();
        static log4net.ILog logger = log4net.LogManager.GetLogger(typeof(RecordHelper));
        #region Константы

        public const char ApproxSign = '≈';

        public const string InterfaceGuid16 = "00000016-0000-0000-0000-000000000000";
        public const string InterfaceGuid17 = "00000017-0000-0000-0000-000000000000";
        public const string InterfaceGuid18 = "00000018-0000-0000-0000-000000000000";
        public const string InterfaceGuid19 = "00000019-0000-0000-0000-000000000000";
        public const string InterfaceGuid1A = "0000001A-0000-0000-0000-000000000000";
        public const string InterfaceGuid1B = "0000001B-0000-0000-0000-000000000000";
        public const string InterfaceGuid1C = "0000001C-0000-0000-0000-000000000000";
        public const string InterfaceGuid1D = "0000001D-0000-0000-0000-000000000000";

        // Имена системных папок
        public const string ArchiveFolderName = "Архив";
        public const string PhotosFolderName = "Фотографии";
        public static Guid DefaultGuid = new Guid(StringTable.DefaultGuidText());

        // Тип папки
        public const string FolderTypeName = "AMA.Folder";

        /// <summary>
        ///     Типы счетов.
        /// </summary>
        public const string DepositAccountName = "Депозит";

        /// <summary>
        ///     Типы счетов.
        /// </summary>
        public const string MainAccountName = "Основной";


        /// <summary>
        ///     Типы счетов типа "Основной".
        /// </summary>
        public const string AdvanceAccountName = "Задатки";

        /// <summary>
        ///     Типы счетов типа "Основной".
        /// </summary>
        public const string CollateralAccountName = "Залоговый";

        /// <summary>
        ///     Типы счетов типа "Основной".
        /// </summary>
        public const string OwnFundsAccountName = "Собственные средства АУ";

        /// <summary>
        ///     Типы счетов типа "Основной".
        /// </summary>
        public const string CashDeskName = "Касса";

        public static object[] CodeNames = new object[] {
            StringTable.CodeName1(), StringTable.CodeName2(), StringTable.CodeName3(), StringTable.CodeName4(),
            StringTable.CodeName5(), StringTable.CodeName6(), StringTable.CodeName7(), StringTable.CodeName8(),
            StringTable.CodeName9(), StringTable.CodeName10() };

        #endregion


        #region Виды имущества

        /// <summary>
        ///     Возвращает ID вида имущества по номеру.
        /// </summary>
        public static Guid GetAssetKindGuid(int aKind)
        {
            Guid result = default(Guid);
            switch (aKind)
            {
                case 1:
                    result = GetEnumGuid(AssetKind.ImmovableProperty);
                    break;
                case 2:
                    result = GetEnumGuid(AssetKind.MovableProperty);
                    break;
                case 3:
                    result = GetEnumGuid(AssetKind.Cash);
                    break;
                case 4:
                    result = GetEnumGuid(AssetKind.Shares);
                    break;
                case 5:
                    result = GetEnumGuid(AssetKind.OtherSecurities);
                    break;
                case 6:
                    result = GetEnumGuid(AssetKind.ValuableProperty);
                    break;
                case 7:
                    result = GetEnumGuid(AssetKind.Receivables);
                    break;
                case 8:
                    result = GetEnumGuid(AssetKind.IntellectualProperty);
                    break;
            }
            return result;
        }

        /// <summary>
        ///     Возвращает название вида имущества по ID.
        /// </summary>
        public static string GetAssetKindName(Guid aTypeID)
        {
            if (aTypeID == GetEnumGuid(AssetKind.ImmovableProperty))
                return StringTable.AssetKindName1();
            if (aTypeID == GetEnumGuid(AssetKind.MovableProperty))
                return StringTable.AssetKindName2();
            if (aTypeID == GetEnumGuid(AssetKind.Cash))
                return StringTable.AssetKindName3();
            if (aTypeID == GetEnumGuid(AssetKind.Shares))
                return StringTable.AssetKindName4();
            if (aTypeID == GetEnumGuid(AssetKind.OtherSecurities))
                return StringTable.AssetKindName5();
            if (aTypeID == GetEnumGuid(AssetKind.ValuableProperty))
                return StringTable.AssetKindName6();
            if (aTypeID == GetEnumGuid(AssetKind.Receivables))
                return StringTable.AssetKindName7();
            if (aTypeID == GetEnumGuid(AssetKind.IntellectualProperty))
                return StringTable.AssetKindName8();
            return string.Empty;
        }

        public static AssetGroup FindAssetGroup(Guid aID)
        {
            return Enum.GetValues(typeof(AssetGroup)).Cast<AssetGroup>().ToList()
                .FirstOrDefault(group => GetEnumGuid(group) == aID);
        }

        public static AssetKind FindAssetKind(Guid aID)
        {
            return Enum.GetValues(typeof(AssetKind)).Cast<AssetKind>().ToList()
                .FirstOrDefault(kind => GetEnumGuid(kind) == aID);
        }

        #endregion

        #region Подписи

        public static string GetStatusLabel(int aValue)
        {
            switch (aValue)
            {
                case 0:
                    return StringTable.StatusLabel0();
                case 1:
                    return StringTable.StatusLabel1();
                case 2:
                    return StringTable.StatusLabel2();
                case 3:
                    return StringTable.StatusLabel3();
                case 4:
                    return StringTable.StatusLabel4();
                default:
                    return 4.ToString();
            }
        }

        public static string GetPaymentPeriodLabel(int aValue)
        {
            switch (aValue)
            {
                case 0:
                    return StringTable.PaymentPeriodLabel0();
                case 1:
                    return StringTable.PaymentPeriodLabel1();
                case 2:
                    return StringTable.PaymentPeriodLabel2();
                case 3:
                    return StringTable.PaymentPeriodLabel3();
                default:
                    return 3.ToString();
            }
        }

        public static string GetDocumentLabel(int aValue)
        {
            switch (aValue)
            {
                case 0:
                    return StringTable.DocumentLabel0();
                case 1:
                    return StringTable.DocumentLabel1();
                case 2:
                    return StringTable.DocumentLabel2();
                case 3:
                    return StringTable.DocumentLabel3();
                case 4:
                    return StringTable.DocumentLabel4();
                case 5:
                    return StringTable.DocumentLabel5();
                case 6:
                    return StringTable.DocumentLabel6();
                default:
                    throw new NotSupportedException(StringTable.UnknownDocumentLabel());
            }
        }

        public static bool IsKnownAssetGroup(Guid aID)
        {
            foreach (object value in Enum.GetValues(typeof(AssetGroup)))
            {
                long number = Convert.ToInt64(value);
                if (aID == CommonHelpers.GuidFromLong(number))
                    return true;
            }
            return false;
        }

        #endregion

        #region Режим пользователя

        public static IList GetUserRoles()
        {
            return EnumTitles.GetNames(typeof(UserRole));
        }

        public static IList GetAssignableUserRoles()
        {
            IList roles = GetUserRoles();
            roles.Remove(GetUserRoleCode(UserRole.Superuser));
            roles.Remove(GetUserRoleCode(UserRole.EmployeeLimited));
            return roles;
        }

        public static IList GetDefaultUserRoles()
        {
            return new ArrayList() { GetUserRoleCode(UserRole.Superuser) };
        }

        public static string GetUserRoleCode(UserRole aRole)
        {
            return EnumTitles.GetName(aRole);
        }

        public static string GetUserRoleTitle(UserRole aRole)
        {
            return EnumTitles.GetDescription(aRole);
        }

        public static UserRole ParseUserRole(string aName)
        {
            return (UserRole)EnumTitles.FindValueByName(typeof(UserRole), aName);
        }

        #endregion

        #region Статьи расходов

        public static int GetCostItemCode(CostItem aItem)
        {
            return EnumTitles.FindValueByName(typeof(CashFlowItem), EnumTitles.GetName(aItem));
        }

        public static string GetCostItemName(CostItem aItem)
        {
            return EnumTitles.GetDescription(aItem);
        }

        public static string GetCashFlowItemName(CashFlowItem aItem)
        {
            return EnumTitles.GetDescription(aItem);
        }

        #endregion

        /// <summary>
        ///     Возвращает ID элемента перечисления, заданный атрибутом.
        /// </summary>
        public static Guid GetEnumGuid(Enum aValue)
        {
            MemberInfo[] members = aValue.GetType().GetMember(aValue.ToString());
            if (members != null && members.Length > 0)
            {
                object[] attributes = members[0].GetCustomAttributes(typeof(CodeGuidAttribute), false);
                if (attributes != null && attributes.Length > 0)
                    return ((CodeGuidAttribute)attributes[0]).ClassGuid;
            }
            throw new ArgumentException(StringTable.MissingGuidPrefix() + aValue.ToString() + StringTable.MissingGuidSuffix());
        }

        #region Виды собственности

        public static bool IsJointProperty(Guid aID)
        {
            if (aID == GetEnumGuid(OwnershipType2.Joint) || aID == GetEnumGuid(OwnershipType2.JointShare) || aID == GetEnumGuid(OwnershipType2.JointOther))
                return true;
            if (IsUnknownAssetGuid(aID))
                return IsJointOwnershipInDb(aID);
            return false;
        }

        public static bool IsUnknownAssetGuid(Guid aID)
        {
            foreach (object value in Enum.GetValues(typeof(OwnershipType2)))
            {
                OwnershipType2 type = (OwnershipType2)Convert.ToInt32(value);
                if (aID == GetEnumGuid(type))
                    return false;
            }
            return true;
        }

        public static bool IsJointOwnershipInDb(Guid aID)
        {
            OBVEVO.Data.ProcedureDS records = OBVEVO.Data.BO.ProcedureBO.GetById(aID, null, null);
            if (records.Procedure.Count > 0 && records.Procedure[0].custom)
            {
                Guid linkedId = records.Procedure[0].parent_id;
                return linkedId == GetEnumGuid(OwnershipType2.Joint) || linkedId == GetEnumGuid(OwnershipType2.JointShare) || linkedId == GetEnumGuid(OwnershipType2.JointOther);
            }
            return aID == GetEnumGuid(OwnershipType2.Joint) || aID == GetEnumGuid(OwnershipType2.JointShare) || aID == GetEnumGuid(OwnershipType2.JointOther);
        }

        public static bool IsGuidOfType(Guid aID, OwnershipType2 aType)
        {
            OBVEVO.Data.ProcedureDS records = OBVEVO.Data.BO.ProcedureBO.GetById(aID, null, null);
            if (records.Procedure[0].custom)
                return records.Procedure[0].parent_id == GetEnumGuid(aType);
            return aID == GetEnumGuid(aType);
        }

        public static Guid ResolveLinkedGuid(Guid aID)
        {
            OBVEVO.Data.ProcedureDS records = OBVEVO.Data.BO.ProcedureBO.GetById(aID, null, null);
            if (records.Procedure[0].custom)
                return records.Procedure[0].parent_id;
            return aID;
        }

        public static OwnershipType2 FindAssetType(Guid aID, IDbTransaction aTransaction = null)
        {
            OwnershipType2 found = Enum.GetValues(typeof(OwnershipType2)).Cast<OwnershipType2>().ToList()
                .FirstOrDefault(type => GetEnumGuid(type) == aID);
            if ((int)found != 0)
                return found;

            OBVEVO.Data.ProcedureDS records = OBVEVO.Data.BO.ProcedureBO.GetById(aID, aTransaction, null);
            if (records.Procedure.Count > 0 && records.Procedure[0].custom && !records.Procedure[0].Isparent_idNull())
                return FindAssetType(records.Procedure[0].parent_id, aTransaction);
            return (OwnershipType2)0;
        }

        public static string GetOwnershipName(Guid aID)
        {
            if (aID == GetEnumGuid(OwnershipType2.Secondary) || aID == GetEnumGuid(OwnershipType2.Primary) || aID == GetEnumGuid(OwnershipType2.SecondaryCommon) || aID == GetEnumGuid(OwnershipType2.SecondaryShare))
                return StringTable.OwnershipName1();
            if (aID == GetEnumGuid(OwnershipType2.Individual) || aID == GetEnumGuid(OwnershipType2.IndividualShare))
                return StringTable.OwnershipName2();
            if (aID == GetEnumGuid(OwnershipType2.Common) || aID == GetEnumGuid(OwnershipType2.CommonShare))
                return StringTable.OwnershipName3();
            if (aID == GetEnumGuid(OwnershipType2.Joint) || aID == GetEnumGuid(OwnershipType2.JointShare) || aID == GetEnumGuid(OwnershipType2.JointOther))
                return StringTable.OwnershipName4();
            return string.Empty;
        }

        public static string GetOwnershipLabel(Guid aID)
        {
            Guid source = ResolveSourceGuid(aID);
            if (source == GetEnumGuid(OwnershipType2.Secondary) || source == GetEnumGuid(OwnershipType2.Primary) || source == GetEnumGuid(OwnershipType2.SecondaryCommon) || source == GetEnumGuid(OwnershipType2.SecondaryShare))
                return StringTable.CachedString952();
            if (source == GetEnumGuid(OwnershipType2.Individual) || source == GetEnumGuid(OwnershipType2.IndividualShare))
                return StringTable.CachedString953();
            if (source == GetEnumGuid(OwnershipType2.Common) || source == GetEnumGuid(OwnershipType2.CommonShare))
                return StringTable.CachedString954();
            if (source == GetEnumGuid(OwnershipType2.Joint))
                return StringTable.CachedString955();
            if (source == GetEnumGuid(OwnershipType2.JointShare))
                return StringTable.CachedString956();
            if (source == GetEnumGuid(OwnershipType2.JointOther))
                return StringTable.OwnershipLabel6();
            return string.Empty;
        }

        public static string GetOwnershipCode(OwnershipType2 aType)
        {
            switch (aType)
            {
                case OwnershipType2.Secondary:
                case OwnershipType2.Primary:
                    return StringTable.LocalText495();
                case OwnershipType2.SecondaryCommon:
                case OwnershipType2.SecondaryShare:
                    return StringTable.LocalText497();
                case OwnershipType2.Individual:
                case OwnershipType2.IndividualShare:
                    return StringTable.LocalText494();
                case OwnershipType2.Common:
                case OwnershipType2.CommonShare:
                    return StringTable.LocalText496();
                case OwnershipType2.Joint:
                    return StringTable.LocalText594();
                case OwnershipType2.JointShare:
                    return StringTable.LocalText596();
                case OwnershipType2.JointOther:
                    return StringTable.CachedString832();
                default:
                    return string.Empty;
            }
        }

        public static string GetRightsLabel(Guid aID)
        {
            Guid source = ResolveSourceGuid(aID);
            if (source == GetEnumGuid(OwnershipType2.Secondary) || source == GetEnumGuid(OwnershipType2.Primary) || source == GetEnumGuid(OwnershipType2.SecondaryCommon) || source == GetEnumGuid(OwnershipType2.SecondaryShare) || source == GetEnumGuid(OwnershipType2.Common) || source == GetEnumGuid(OwnershipType2.CommonShare))
                return StringTable.CachedString953();
            if (source == GetEnumGuid(OwnershipType2.JointShare))
                return StringTable.CachedString955();
            if (source == GetEnumGuid(OwnershipType2.JointOther))
                return StringTable.CachedString955();
            return GetOwnershipLabel(aID);
        }

        public static bool IsLinkedRecord(Guid aID)
        {
            return OBVEVO.Data.BO.ProcedureBO.GetById(aID, null, null).Procedure[0].custom;
        }

        public static Guid ResolveSourceGuid(Guid aID)
        {
            OBVEVO.Data.ProcedureDS records = OBVEVO.Data.BO.ProcedureBO.GetById(aID, null, null);
            if (records.Procedure[0].custom)
                return records.Procedure[0].parent_id;
            return aID;
        }

        public static bool IsCompoundType(Guid aID)
        {
            if (aID == GetEnumGuid(OwnershipType2.IndividualShare) || aID == GetEnumGuid(OwnershipType2.Primary) || aID == GetEnumGuid(OwnershipType2.JointShare) || aID == GetEnumGuid(OwnershipType2.Joint) || aID == GetEnumGuid(OwnershipType2.SecondaryShare) || aID == GetEnumGuid(OwnershipType2.JointOther))
                return true;
            return false;
        }

        #endregion

        #region Справочники по подписям

        public static IList GetDeadlineKinds()
        {
            return EnumTitles.GetDescriptions(typeof(DeadlineKind));
        }

        public static string GetDeadlineKindName(DeadlineKind aKind)
        {
            return EnumTitles.GetDescription(aKind);
        }

        public static DeadlineKind ParseDeadlineKind(string aText)
        {
            return (DeadlineKind)EnumTitles.FindValueByDescription(typeof(DeadlineKind), aText);
        }

        public static int ParseLegalForm(string aName)
        {
            return EnumTitles.FindValueByName(typeof(LegalForm), aName);
        }

        public static int ParseOwnershipForm(string aName)
        {
            return EnumTitles.FindValueByName(typeof(OwnershipForm), aName);
        }

        public static string ToAccountTypeLabel(string aName)
        {
            return EnumTitles.GetDescriptionByName(aName, typeof(AccountType));
        }

        public static string ToCurrencyLabel(string aName)
        {
            return EnumTitles.GetDescriptionByName(aName, typeof(CurrencyType));
        }

        public static string ToSecurityLabel(string aName)
        {
            return EnumTitles.GetDescriptionByName(aName, typeof(SecurityType));
        }

        public static string GetPaymentFrequencyCode(PaymentFrequency aFrequency)
        {
            return EnumTitles.GetDescription(aFrequency);
        }

        public static IList GetPaymentFrequencies()
        {
            return EnumTitles.GetDescriptions(typeof(PaymentFrequency));
        }

        public static PaymentFrequency ParsePaymentFrequency(string aText)
        {
            return (PaymentFrequency)EnumTitles.FindValueByDescription(typeof(PaymentFrequency), aText);
        }

        public static BusinessDayRule ParseBusinessDayRule(string aText)
        {
            return (BusinessDayRule)EnumTitles.FindValueByDescription(typeof(BusinessDayRule), aText);
        }

        public static string GetPaymentMethodCode(PaymentMethod aMethod)
        {
            return EnumTitles.GetDescription(aMethod);
        }

        public static IList GetPaymentMethods()
        {
            return EnumTitles.GetDescriptions(typeof(PaymentMethod));
        }

        public static string GetExpenseCategoryCode(ExpenseCategory aCategory)
        {
            return EnumTitles.GetDescription(aCategory);
        }

        #endregion

        /// <summary>
        ///     Возвращает первый месяц квартала, в который попадает дата.
        /// </summary>
        public static int GetQuarterStartMonth(DateTime aDate)
        {
            switch (aDate.Month)
            {
                case 1:
                case 2:
                case 3:
                    return 1;
                case 4:
                case 5:
                case 6:
                    return 4;
                case 7:
                case 8:
                case 9:
                    return 7;
                default:
                    return 10;
            }
        }

        #region Бюллетени

        public static Guid GetBulletinGuid(string aCode)
        {
            if (aCode == BulletinTypesHelper.BulletinCode(BulletinTypes.Bulletin1))
                return CommonHelpers.GuidFromLong(167L);
            if (aCode == BulletinTypesHelper.BulletinCode(BulletinTypes.Bulletin2))
                return CommonHelpers.GuidFromLong(168L);
            if (aCode == BulletinTypesHelper.BulletinCode(BulletinTypes.Bulletin3))
                return CommonHelpers.GuidFromLong(169L);
            if (aCode == BulletinTypesHelper.BulletinCode(BulletinTypes.Bulletin4))
                return CommonHelpers.GuidFromLong(170L);
            if (aCode == BulletinTypesHelper.BulletinCode(BulletinTypes.Bulletin5))
                return CommonHelpers.GuidFromLong(210L);
            if (aCode == BulletinTypesHelper.BulletinCode(BulletinTypes.BulletinBuilder))
                return CommonHelpers.GuidFromLong(415L);
            if (aCode == BulletinTypesHelper.BulletinCode(BulletinTypes.Bulletin8))
                return CommonHelpers.GuidFromLong(419L);
            if (aCode == BulletinTypesHelper.BulletinCode(BulletinTypes.Bulletin9))
                return CommonHelpers.GuidFromLong(420L);
            return Guid.Empty;
        }

        public static string GetBulletinName(BulletinTypes aType, Guid aDocumentId)
        {
            IList bulletins = GetAllBulletins();
            foreach (Bulletin bulletin in bulletins)
            {
                if (bulletin.type != BulletinTypes.BulletinUser && bulletin.type == aType)
                    return bulletin.Name;
                if (bulletin.type == BulletinTypes.BulletinUser && bulletin.type == aType && bulletin.DocumentId == aDocumentId)
                    return bulletin.Name;
            }
            return ((Bulletin)bulletins[0]).Name;
        }

        public static IList GetAllBulletins()
        {
            ArrayList bulletins = new ArrayList();
            bulletins.AddRange((ICollection)GetStandardBulletins());
            bulletins.AddRange((ICollection)GetBuilderBulletins());
            return bulletins;
        }

        public static IList GetStandardBulletins()
        {
            ArrayList bulletins = new ArrayList();
            string code = string.Empty;
            string name = string.Empty;
            Guid id = Guid.Empty;
            foreach (BulletinTypes type in Enum.GetValues(typeof(BulletinTypes)))
            {
                code = BulletinTypesHelper.BulletinCode(type);
                if (code != StringTable.ExcludedBulletinCode1() && code != StringTable.ExcludedBulletinCode2())
                {
                    name = BulletinTypesHelper.BulletineName(type);
                    id = GetBulletinGuid(code);
                    bulletins.Add(new Bulletin(type, id, name));
                }
            }
            bulletins.AddRange((ICollection)LoadUserBulletins(CommonHelpers.GuidFromLong(13L)));
            return bulletins;
        }

        public static IList GetBuilderBulletins()
        {
            ArrayList bulletins = new ArrayList();
            string code = BulletinTypesHelper.BulletinCode(BulletinTypes.BulletinBuilder);
            string name = BulletinTypesHelper.BulletineName(BulletinTypes.BulletinBuilder);
            Guid id = GetBulletinGuid(code);
            bulletins.Add(new Bulletin(BulletinTypes.BulletinBuilder, id, name));
            bulletins.AddRange((ICollection)LoadUserBulletins(CommonHelpers.GuidFromLong(15L)));
            return bulletins;
        }

        private static IList LoadUserBulletins(Guid aParentId)
        {
            ArrayList bulletins = new ArrayList();
            OBVEVO.Data.DocumentDS documents = new OBVEVO.Data.DocumentDS();
            new OBVEVO.Data.DocumentDSTableAdapters.DocumentTableAdapter().FillWhere2(documents.Document, "D.document_id IN (SELECT document_id FROM DocumentGroupValues WHERE documentgroup_id = @p0)", aParentId);
            foreach (OBVEVO.Data.DocumentDS.DocumentRow row in documents.Document)
            {
                bool exists = false;
                foreach (Bulletin bulletin in bulletins)
                {
                    if (bulletin.DocumentId == row.document_id)
                    {
                        exists = true;
                        break;
                    }
                }
                if (!exists)
                    bulletins.Add(new Bulletin(BulletinTypes.BulletinUser, row.document_id, row.name));
            }
            return bulletins;
        }

        public static ArrayList FilterBulletinItems(OBVEVO.Data.BO.AssemblyBO.AgendaItem[] aItems, Guid aDocumentId)
        {
            ArrayList result = new ArrayList();
            BulletinTypes type = FindBulletinType(GetAllBulletins(), aDocumentId);
            foreach (OBVEVO.Data.BO.AssemblyBO.AgendaItem item in aItems)
            {
                if (item.BulletinType == BulletinTypes.BulletinUser && item.IdBulletinUser == aDocumentId)
                    result.Add(item);
                if (item.BulletinType != BulletinTypes.BulletinUser && item.BulletinType == type)
                    result.Add(item);
            }
            return result;
        }

        public static BulletinTypes FindBulletinType(IList aBulletins, Guid aDocumentId)
        {
            foreach (Bulletin bulletin in aBulletins)
            {
                if (bulletin.DocumentId == aDocumentId)
                    return bulletin.type;
            }
            return BulletinTypes.BulletinUser;
        }

        public static Guid GetBulletinDocumentId(BulletinTypes aType, Guid aDocumentId)
        {
            if (aType == BulletinTypes.BulletinUser)
                return aDocumentId;

            foreach (Bulletin bulletin in GetAllBulletins())
            {
                if (bulletin.type != BulletinTypes.BulletinUser && bulletin.type == aType)
                    return bulletin.DocumentId;
            }
            return Guid.Empty;
        }

        #endregion

        #region Способ связи

        public static IList GetFormTypes()
        {
            return EnumTitles.GetDescriptions(typeof(FormType));
        }

        public static FormType ParseFormType(string aText)
        {
            return (FormType)EnumTitles.FindValueByDescription(typeof(FormType), aText);
        }

        public static string GetFormTypeCode(FormType aType)
        {
            return EnumTitles.GetDescription(aType);
        }

        #endregion

        public static void ShowError(Exception aException)
        {
            MessageDisplay.ShowExceptionMessage(aException, null);
        }

        #region Работа со строками таблиц

        public static object GetRowValue(DataRow aRow, string aColumn, ValueKind aKind)
        {
            if (aRow == null || aColumn == null || aColumn == string.Empty)
                return null;

            if (aRow.IsNull(aColumn))
            {
                switch (aKind)
                {
                    case ValueKind.Int32:
                    case ValueKind.Int64:
                        return 0;
                    case ValueKind.Double:
                    case ValueKind.Money:
                    case ValueKind.Number:
                        return 0d;
                    case ValueKind.Date:
                        return DateTime.MinValue;
                    case ValueKind.Text:
                        return string.Empty;
                    case ValueKind.Boolean:
                        return false;
                    case ValueKind.DateTime:
                        return DateTime.MinValue;
                    default:
                        return null;
                }
            }
            return aRow[aColumn];
        }

        public static bool GetRowBool(DataRow aRow, string aColumn)
        {
            if (aRow == null || aColumn == null || aColumn == string.Empty)
                return false;
            if (aRow.IsNull(aColumn))
                return false;
            return Convert.ToBoolean(aRow[aColumn]);
        }

        public static int GetRowInt(DataRow aRow, string aColumn, int aDefault = 0)
        {
            if (aRow == null || aColumn == null || aColumn == string.Empty)
                return 0;
            if (aRow.IsNull(aColumn))
                return aDefault;
            return Convert.ToInt32(aRow[aColumn]);
        }

        public static double GetRowDouble(DataRow aRow, string aColumn, double aDefault = 0d)
        {
            if (aRow == null || aColumn == null || aColumn == string.Empty)
                return 0d;
            if (aRow.IsNull(aColumn))
                return aDefault;
            return Convert.ToDouble(aRow[aColumn]);
        }

        public static void SetRowValue(DataRow aRow, string aColumn, string aValue, ValueKind aKind)
        {
            if (aRow == null || aColumn == null || aColumn == string.Empty)
                return;

            if (aValue == null || aValue == StringTable.NullText() || aValue == CommonHelpers.GuidToText(Guid.Empty))
            {
                aRow[aColumn] = DBNull.Value;
                return;
            }

            switch (aKind)
            {
                case ValueKind.Int64:
                    aRow[aColumn] = long.Parse(aValue);
                    return;
                case ValueKind.Int32:
                    aRow[aColumn] = int.Parse(aValue);
                    return;
                case ValueKind.Money:
                    aRow[aColumn] = double.Parse(aValue, NumberStyles.Currency);
                    return;
                case ValueKind.Decimal:
                    aRow[aColumn] = decimal.Parse(aValue, NumberStyles.Currency);
                    return;
                case ValueKind.Date:
                    aRow[aColumn] = CommonHelpers.ParseDate(aValue, CommonHelpers.DateMode.Short);
                    return;
                case ValueKind.Double:
                case ValueKind.Number:
                    aRow[aColumn] = double.Parse(aValue);
                    return;
                case ValueKind.Text:
                    aRow[aColumn] = aValue;
                    return;
                case ValueKind.Boolean:
                    bool flag = false;
                    if (aValue == StringTable.TrueText1() || aValue == StringTable.TrueText2() || aValue == StringTable.TrueText3() || aValue == StringTable.TrueText4())
                        flag = true;
                    else if (aValue == StringTable.FalseText1() || aValue == StringTable.CachedString1033() || aValue == StringTable.FalseText2() || aValue == StringTable.CachedString971())
                        flag = false;
                    aRow[aColumn] = flag;
                    return;
                case ValueKind.DateTime:
                    aRow[aColumn] = CommonHelpers.ParseDate(aValue, CommonHelpers.DateMode.Short);
                    return;
                case ValueKind.Guid:
                    aRow[aColumn] = CommonHelpers.ParseGuid(aValue);
                    return;
                case ValueKind.Int16:
                    aRow[aColumn] = short.Parse(aValue);
                    return;
                default:
                    return;
            }
        }

        public static void SetRowString(DataRow aRow, string aColumn, string aValue)
        {
            if (aRow == null || aColumn == null || aColumn == string.Empty)
                return;

            if (aValue == null || aValue == StringTable.NullText())
            {
                aRow[aColumn] = DBNull.Value;
                return;
            }
            aRow[aColumn] = aValue;
        }

        public static object ToDbValue(object aValue)
        {
            if (aValue == null)
                return DBNull.Value;
            if (aValue is string && (string)aValue == string.Empty)
                return DBNull.Value;
            if (aValue is DateTime)
                return ((DateTime)aValue).ToString(StringTable.DateTimeFormat());
            if (aValue is decimal)
                return Convert.ToDouble(aValue);
            if (aValue is Enum)
                return Convert.ToInt32(aValue);
            return aValue;
        }

        #endregion

        public static string LoadDatabaseVersion()
        {
            IDbConnection connection;
            if (AppConfig.Instance().DbType == StringTable.PostgresTypeName())
            {
                string server = AppConfig.Instance().DbServer;
                string database = AppConfig.Instance().DbName;
                string user = AppConfig.Instance().DbUser;
                string password = AppConfig.Instance().DbPassword;
                string port = AppConfig.Instance().DbPort;
                bool useSsl = AppConfig.Instance().UseSsl;
                connection = DbConnectionManager.CreateNpgsqlConnection(server, database, port, user, password, useSsl);
            }
            else
            {
                connection = DbConnectionManager.CreateOleDbConnection(AppConfig.Instance().DatabasePath);
            }

            string version = string.Empty;
            try
            {
                connection.Open();
                version = AppSettings2.GetSettingValue(StringTable.DatabaseVersionKey(), connection);
            }
            finally
            {
                DbConnectionManager.CloseAndDispose(connection);
            }
            return version;
        }

        internal static IDbConnection ResolveConnection(IDbConnection aConnection, IDbTransaction aTransaction)
        {
            IDbConnection connection = aTransaction != null ? aTransaction.Connection : aConnection;
            if (connection == null)
                connection = DbConnectionManager.Connection;
            return connection;
        }

        public static string RemoveInvalidChars(string aText)
        {
            char[] invalid = StringTable.InvalidFileChars().ToCharArray();
            string result = aText;
            int index = result.IndexOfAny(invalid);
            while (index != -1)
            {
                result = result.Remove(index, 1);
                index = result.IndexOfAny(invalid);
            }
            return result;
        }

        public static string DeclineByCount(int aCount, string aWord)
        {
            return new Slepov.Russian.Morpher.Склонятель().Согласовать(checked((uint)aCount), aWord);
        }

        public class CodeGuidAttribute : Attribute
        {
            public Guid ClassGuid;

            public CodeGuidAttribute(string aGuid)
            {
                ClassGuid = new Guid(aGuid);
            }
        }

        #region Объекты HomeBoxField

        public enum AssetGroup : int
        {
            [EnumTitles("ShowAll", "ShowAll")]
            [CodeGuid("{00000001-0000-0000-0000-000000000000}")]
            ShowAll = 1,

            [EnumTitles("Buildings", "Здания")]
            [CodeGuid("{00000002-0000-0000-0000-000000000000}")]
            Buildings = 2,

            [EnumTitles("Constructions", "Сооружения")]
            [CodeGuid("{00000003-0000-0000-0000-000000000000}")]
            Constructions = 3,

            [EnumTitles("Transport", "Транспортные средства")]
            [CodeGuid("{00000004-0000-0000-0000-000000000000}")]
            Transport = 4,

            [EnumTitles("Equipment", "Машины и оборудование")]
            [CodeGuid("{00000005-0000-0000-0000-000000000000}")]
            Equipment = 5,

            [EnumTitles("Others", "Прочие")]
            [CodeGuid("{00000006-0000-0000-0000-000000000000}")]
            Others = 6,

            [EnumTitles("IntangibleAssets", "Нематериальные активы")]
            [CodeGuid("{00000007-0000-0000-0000-000000000000}")]
            IntangibleAssets = 7,

            [EnumTitles("LongInvestments", "Долгосрочные финансовые вложения")]
            [CodeGuid("{00000008-0000-0000-0000-000000000000}")]
            LongInvestments = 8,

            [EnumTitles("Resources", "Запасы")]
            [CodeGuid("{00000009-0000-0000-0000-000000000000}")]
            Resources = 9,

            [EnumTitles("ShortInvestments", "Краткосрочные финансовые вложения")]
            [CodeGuid("{0000000A-0000-0000-0000-000000000000}")]
            ShortInvestments = 10,

            [EnumTitles("NDS", "НДС (Налог на добавленную стоимость)")]
            [CodeGuid("{0000000B-0000-0000-0000-000000000000}")]
            ValueAddedTax = 11,

            [EnumTitles("CashAssets", "Денежные средства")]
            [CodeGuid("{0000000C-0000-0000-0000-000000000000}")]
            CashAssets = 12,

            [EnumTitles("IncomplConstr", "Незавершенное строительство")]
            [CodeGuid("{0000000D-0000-0000-0000-000000000000}")]
            IncompleteConstruction = 13,

            [EnumTitles("IncomplProduct", "Незавершенное производство")]
            [CodeGuid("{0000000E-0000-0000-0000-000000000000}")]
            IncompleteProduction = 14,

            [EnumTitles("DeptorsDebt", "Дебиторская задолженность")]
            [CodeGuid("{0000000F-0000-0000-0000-000000000000}")]
            DebtorsDebt = 15,

            [EnumTitles("OS", "Основные средства")]
            [CodeGuid("{00000010-0000-0000-0000-000000000000}")]
            FixedAssets = 16,

            [EnumTitles("FloatingOthers", "Прочие оборотные активы")]
            [CodeGuid("{00000011-0000-0000-0000-000000000000}")]
            FloatingOthers = 17,

            [EnumTitles("FinishedProduct", "Готовая продукция")]
            [CodeGuid("{00000012-0000-0000-0000-000000000000}")]
            FinishedProducts = 18,

            [EnumTitles("ExtrafloatingOthers", "Прочие внеоборотные активы")]
            [CodeGuid("{00000013-0000-0000-0000-000000000000}")]
            ExtrafloatingOthers = 19,

            [EnumTitles("LandPlot", "Земельный участок")]
            [CodeGuid("{00000014-0000-0000-0000-000000000000}")]
            LandPlot = 20,

            [EnumTitles("InsulatedSpace", "Изолированное помещение")]
            [CodeGuid("{00000015-0000-0000-0000-000000000000}")]
            InsulatedSpace = 21
        }

        #endregion Объекты HomeBoxField

        public enum DocumentStatus : int
        {
            New = 0,

            InWork = 1,

            Done = 2,

            Cancelled = 3,

            Archived = 4
        }

        public enum YesNo2 : int
        {
            No = 0,

            Yes = 1
        }

        public enum ReportSection : int
        {
            Section1 = 0,

            Section2 = 1,

            Section3 = 2,

            Section4 = 3,

            Section5 = 4,

            Section6 = 5
        }

        #region Тип залога

        public enum PropertyCategory : int
        {
            [EnumTitles("none", "")]
            None = 0,

            [EnumTitles("AssetsDeposit", "Имущество являющееся предметом залога")]
            AssetsDeposit = 1,

            [EnumTitles("social", "Социально значимые объекты")]
            Social = 2,

            [EnumTitles("houses", "Жилые дома")]
            Houses = 3,

            [EnumTitles("other", "Иные")]
            Other = 4,

            [EnumTitles("MoveAssest", "Движимое имущество")]
            MovableAssets = 5
        }

        #endregion Тип залога

        #region Режим пользователя

        public enum UserRole : int
        {
            [EnumTitles("Суперпользователь", "Имеет полный доступ ко всем объектам в базе данных, документам, управлению правами, создание АУ, предприятий, процедур.")]
            Superuser = 1,

            [EnumTitles("Руководитель", "Имеет полный доступ к объектам и документам, доступ к изменению свойств АУ, предприятий и процедур по назначенным процедурам. Доступ ко всем остальным объектам в базе данных, документам в файловом хранилище в режиме «только чтение».")]
            Manager = 2,

            [EnumTitles("Сотрудник", "Имеет полный доступ к объектам и документам, создателем которых является, в рамках разрешенных процедур. Доступ ко всем объектам в базе данных, документам в файловом хранилище в режиме «только чтение».")]
            Employee = 3,

            [EnumTitles("Сотрудник", "Имеет полный доступ к объектам и документам, создателем которых является, в рамках разрешенных процедур. Доступ ко всем объектам в базе данных, документам в файловом хранилище в режиме «только чтение».")]
            EmployeeLimited = 4,

            [EnumTitles("Гость", "Имеет доступ ко всем объектам в базе данных, документам в файловом хранилище в режиме «только чтение».")]
            Guest = 5
        }

        #endregion Режим пользователя

        public enum ApprovalState : int
        {
            Pending = 1,
            Approved = 2
        }

        public enum NotificationKind : int
        {
            Info = 10,
            Warning = 14,
            Error = 15,
            Reminder = 16,
            Deadline = 17
        }

        public enum CreditorGroup : int
        {
            [CodeGuid("{00000001-0000-0000-0000-000000000000}")]
            Person2 = 1,

            [CodeGuid("{00000002-0000-0000-0000-000000000000}")]
            Group2 = 2,

            [CodeGuid("{00000003-0000-0000-0000-000000000000}")]
            Group3 = 3,

            [CodeGuid("{00000004-0000-0000-0000-000000000000}")]
            Group4 = 4,

            [CodeGuid("{00000005-0000-0000-0000-000000000000}")]
            Group5 = 5,

            [CodeGuid("{00000006-0000-0000-0000-000000000000}")]
            Group6 = 6,

            [CodeGuid("{00000009-0000-0000-0000-000000000000}")]
            Group9 = 9,

            [CodeGuid("{0000000A-0000-0000-0000-000000000000}")]
            Group10 = 10,

            [CodeGuid("{0000000B-0000-0000-0000-000000000000}")]
            Group11 = 11
        }

        /// <summary>
        ///     Приход/Расход.
        /// </summary>
        public enum CashFlowItem : int
        {
            [EnumTitles("Income", "Доходные статьи")]
            Income = 1,

            [EnumTitles("Outcome", "Расходные статьи")]
            Outcome = 2,

            [EnumTitles("Summ", "Итого")]
            Summ = 3,

            [EnumTitles("Difference", "Разница доходных и расходных статей")]
            Difference = 4
        }

        public enum MeetingStage : int
        {
            Stage0 = 0,

            Stage1 = 1,

            Stage2 = 2,

            Stage3 = 3,

            Stage4 = 4,

            Stage5 = 5
        }

        public enum VoteResult2 : int
        {
            None = -1,

            Against = 0,

            For = 1,

            Abstained = 2
        }

        public enum OwnershipType2 : int
        {
            [CodeGuid("{00000001-0000-0000-0000-000000000000}")]
            Individual = 1,

            [CodeGuid("{00000002-0000-0000-0000-000000000000}")]
            Secondary = 2,

            [CodeGuid("{00000003-0000-0000-0000-000000000000}")]
            Common = 3,

            [CodeGuid("{00000004-0000-0000-0000-000000000000}")]
            SecondaryCommon = 4,

            [CodeGuid("{00000005-0000-0000-0000-000000000000}")]
            IndividualShare = 5,

            [CodeGuid("{00000006-0000-0000-0000-000000000000}")]
            Primary = 6,

            [CodeGuid("{00000007-0000-0000-0000-000000000000}")]
            CommonShare = 7,

            [CodeGuid("{00000008-0000-0000-0000-000000000000}")]
            SecondaryShare = 8,

            [CodeGuid("{00000009-0000-0000-0000-000000000000}")]
            Joint = 9,

            [CodeGuid("{0000000A-0000-0000-0000-000000000000}")]
            JointShare = 10,

            [CodeGuid("{0000000B-0000-0000-0000-000000000000}")]
            JointOther = 11
        }

        public enum DateField : int
        {
            [EnumTitles("assembly_date", "Дата проведения собрания кредиторов")]
            AssemblyDate = 1,

            [EnumTitles("procedure_start", "Дата начала процедуры")]
            ProcedureStart = 2,

            [EnumTitles("procedure_finish", "Дата окончания процедуры")]
            ProcedureFinish = 3,

            [EnumTitles("publication_date", "Дата публикации")]
            PublicationDate = 4,

            [EnumTitles("assigned_manager_date", "Дата утверждения арбитражного управляющего")]
            AssignedManagerDate = 5,

            [EnumTitles("next_session_date", "Дата судебного заседания о результатах процедуры")]
            NextSessionDate = 6,

            [EnumTitles("proc_start_resolute", "Дата когда арбитражный управляющий узнал о введении процедуры")]
            ProcedureStartResolute = 7
        }

        /// <summary>
        ///     Справочник типов организаций.
        /// </summary>
        public enum LegalForm : int
        {
            [EnumTitles("JSC", "Акционерное общество")]
            Jsc = 0,

            [EnumTitles("PJSC", "Публичное акционерное общество")]
            Pjsc = 1,

            [EnumTitles("LLC", "Общество с ограниченной ответственностью")]
            Llc = 2,

            [EnumTitles("GeneralPartnership", "Полное товарищество")]
            GeneralPartnership = 3,

            [EnumTitles("LimitedPartnership", "Товарищество на вере")]
            LimitedPartnership = 4,

            [EnumTitles("Farm", "Крестьянское (фермерское) хозяйство")]
            Farm = 5,

            [EnumTitles("Cooperative", "Производственный кооператив")]
            Cooperative = 6,

            [EnumTitles("Partnership", "Хозяйственное партнерство")]
            Partnership = 7
        }

        /// <summary>
        ///     Тип счета.
        /// </summary>
        public enum AccountType : int
        {
            [EnumTitles("Deposit", "Депозитный")]
            Deposit = 0,

            [EnumTitles("Current", "Текущий")]
            Current = 1,

            [EnumTitles("Settlement", "Расчетный")]
            Settlement = 2,

            [EnumTitles("Loan", "Ссудный")]
            Loan = 3
        }

        /// <summary>
        ///     Тип бумаг.
        /// </summary>
        public enum SecurityType : int
        {
            [EnumTitles("Bond", "Облигации")]
            Bond = 0,

            [EnumTitles("Bill", "Векселя")]
            Bill = 1
        }

        /// <summary>
        ///     Тип выплат.
        /// </summary>
        public enum PaymentFrequency : int
        {
            [EnumTitles("LUMPSUM", "единовременно")]
            LumpSum = 0,

            [EnumTitles("MONTHLY", "ежемесячно")]
            Monthly = 1,

            [EnumTitles("QUARTERLY", "ежеквартально")]
            Quarterly = 2
        }

        /// <summary>
        ///     Вид вознаграждения.
        /// </summary>
        public enum PaymentMethod : int
        {
            [EnumTitles("FixedSum", "Фиксированная сумма")]
            FixedSum = 0,

            [EnumTitles("HourlyPay", "Почасовая оплата")]
            HourlyPay = 1,

            [EnumTitles("FromCompletedWork", "В зависимости от выполненных работ, согласно актам")]
            FromCompletedWork = 2,

            [EnumTitles("FromServicesRendered", "В зависимости от оказанных услуг, согласно актам")]
            FromServicesRendered = 3,

            [EnumTitles("FreeOfCharge", "Безвозмездно")]
            FreeOfCharge = 4
        }

        public enum RegistryCode : int
        {
            [CodeGuid("{0000000B-0000-0000-0000-000000000000}")]
            Code0 = 0,

            [CodeGuid("{000000D6-0000-0000-0000-000000000000}")]
            Code1 = 1,

            [CodeGuid("{000000D6-0000-0000-0000-000000000000}")]
            Code2 = 2,

            [CodeGuid("{000000AB-0000-0000-0000-000000000000}")]
            Code3 = 3,

            [CodeGuid("{000001AA-0000-0000-0000-000000000000}")]
            Code4 = 4,

            [CodeGuid("{000001AA-0000-0000-0000-000000000000}")]
            Code5 = 5,

            [CodeGuid("{000001AB-0000-0000-0000-000000000000}")]
            Code6 = 6,

            [CodeGuid("{000001DD-0000-0000-0000-000000000000}")]
            Code7 = 7,

            [CodeGuid("{0000019C-0000-0000-0000-000000000000}")]
            Code8 = 8
        }

        public enum ExchangeCode : int
        {
            [CodeGuid("{00002920-0000-0000-0000-000000000000}")]
            Code0 = 0,

            [CodeGuid("{00002922-0000-0000-0000-000000000000}")]
            Code1 = 1,

            [CodeGuid("{00002926-0000-0000-0000-000000000000}")]
            Code2 = 2,

            [CodeGuid("{00002924-0000-0000-0000-000000000000}")]
            Code3 = 3,

            [CodeGuid("{0000291c-0000-0000-0000-000000000000}")]
            Code4 = 4,

            [CodeGuid("{0000291e-0000-0000-0000-000000000000}")]
            Code5 = 5
        }

        public enum FormType : int
        {
            [EnumTitles("Default", "Не требуется")]
            Default = 0,

            [EnumTitles("Form1", "Форма 1")]
            Form1 = 1,

            [EnumTitles("Form2", "Форма 2")]
            Form2 = 2,

            [EnumTitles("Form3", "Форма 3")]
            Form3 = 3
        }

        public enum DocumentSource : int
        {
            [CodeGuid("{00002725-0000-0000-0000-000000000000}")]
            Source0 = 0,

            [CodeGuid("{00002726-0000-0000-0000-000000000000}")]
            Source1 = 1,

            [CodeGuid("{00002721-0000-0000-0000-000000000000}")]
            Source2 = 2,

            [CodeGuid("{0000273D-0000-0000-0000-000000000000}")]
            Source3 = 3
        }

        public enum ReportColumn : int
        {
            Column0 = 0,

            Column1 = 1,

            Column2 = 2,

            Column3 = 3,

            Column4 = 4,

            Column5 = 5,

            Column6 = 6,

            Column7 = 7,

            Column8 = 8,

            Column9 = 9,

            Column10 = 10,

            Column11 = 11,

            Column12 = 12,

            Column13 = 13,

            Column14 = 14,

            Column15 = 15,

            Column16 = 16,

            Column17 = 17,

            Column18 = 18,

            Column19 = 19,

            Column20 = 20,

            Column21 = 21,

            Column22 = 22,

            Column23 = 23,

            Column24 = 24,

            Column25 = 25,

            Column26 = 26,

            Column27 = 27,

            Column28 = 28,

            Column29 = 29,

            Column30 = 30,

            Column31 = 31,

            Column32 = 32,

            Column33 = 33,

            Column34 = 34,

            Column35 = 35
        }

        public enum ProcessStage : int
        {
            Stage0 = 0,

            Stage1 = 1,

            Stage2 = 2,

            Stage3 = 3,

            Stage4 = 4,

            Stage5 = 5,

            Stage6 = 6
        }

        #region Справочник типов имущества.

        ///	<summary>
        ///     Справочник типов имущества.
        /// </summary>
        public enum AssetKind : int
        {
            [EnumTitles("ImmovableProperty", "Недвижимое имущество")]
            [CodeGuid("{00000016-0000-0000-0000-000000000000}")]
            ImmovableProperty = 1,

            [EnumTitles("MovableProperty", "Движимое имущество")]
            [CodeGuid("{00000017-0000-0000-0000-000000000000}")]
            MovableProperty = 2,

            [EnumTitles("Cash", "Денежные средства")]
            [CodeGuid("{00000018-0000-0000-0000-000000000000}")]
            Cash = 3,

            [EnumTitles("Shares", "Акции и иное участие в коммерческих организациях")]
            [CodeGuid("{00000019-0000-0000-0000-000000000000}")]
            Shares = 4,

            [EnumTitles("OtherSecurities", "Иные ценные бумаги")]
            [CodeGuid("{0000001A-0000-0000-0000-000000000000}")]
            OtherSecurities = 5,

            [EnumTitles("ValuableProperty", "Ценное имущество")]
            [CodeGuid("{0000001B-0000-0000-0000-000000000000}")]
            ValuableProperty = 6,

            [EnumTitles("Receivables", "Дебиторская задолженность")]
            [CodeGuid("{0000001C-0000-0000-0000-000000000000}")]
            Receivables = 7,

            [EnumTitles("MeansOfIndividualization", "Исключительные права на результаты интеллектуальной деятельности и приравненные к ним средства индивидуализации")]
            [CodeGuid("{0000001D-0000-0000-0000-000000000000}")]
            IntellectualProperty = 8
        }

        #endregion Справочник типов имущества.

        public enum MandatoryPaymentType : int
        {
            Type0 = 0,

            Type1 = 1,

            Type2 = 2,

            Type3 = 3
        }

        public enum DocCourseStage : int
        {
            Stage0 = 0,

            Stage1 = 1,

            Stage2 = 2,

            Stage3 = 3,

            Stage4 = 4,

            Stage5 = 5,

            Stage6 = 6
        }

        public enum AssetsType : int
        {
            Type0 = 0,

            Type1 = 1
        }

        public enum PublicationType : int
        {
            Type1 = 1,

            Type2 = 2
        }

        #region Объекты Глобального Журнала

        ///	<summary>
        ///     Типы записей журнала.
        /// </summary>
        public enum JournalRecordType : int
        {
            [EnumTitles("Action", "Мероприятие")]
            Action = 1,

            [EnumTitles("Assembly", "Собрание")]
            Assembly = 2,

            [EnumTitles("News", "Новость")]
            News = 3,

            [EnumTitles("Analytics", "Аналитикс")]
            Analytics = 4,

            [EnumTitles("AssemblyNotification", "Собрание")]
            AssemblyNotification = 5,

            [EnumTitles("AssemblyProtocol", "Собрание")]
            AssemblyProtocol = 6,

            [EnumTitles("ReportFinManager", "Отчёт ФУ")]
            ReportFinManager = 7,

            [EnumTitles("AssemblyElrolor", "Собрание")]
            AssemblyElrolor = 8,

            [EnumTitles("ProcedureImplementationFedresurse", "Введение процедуры")]
            ProcedureImplementationFedresurse = 9,

            [EnumTitles("FinishProcedureFedresurse", "Завершение процедуры")]
            FinishProcedureFedresurse = 10,

            [EnumTitles("AssignedManagerFedresurse", "Утверждение управляющего")]
            AssignedManagerFedresurse = 11,

            [EnumTitles("InvalidDeal", "Признание сделки недействительной")]
            InvalidDeal = 12,

            [EnumTitles("AssignedManagerCommersant", "Утверждение управляющего")]
            AssignedManagerCommersant = 13,

            [EnumTitles("AssemblyResultFedresurse", "Собрание")]
            AssemblyResultFedresurse = 14,

            [EnumTitles("ReportKP", "Отчёт КУ")]
            ReportKP = 15,

            [EnumTitles("StatementToTaxationKP", "Утверждение управляющего")]
            StatementToTaxationKP = 16,

            [EnumTitles("Maintenance", "Оптимизация базы данных")]
            Maintenance = 17
        }

        public enum JournalRecordGroup : int
        {
            Group1 = 1,

            Group2 = 2,

            Group3 = 3,

            Group4 = 4,

            Group5 = 5,

            Group6 = 6
        }

        #endregion Объекты Глобального Журнала


        public enum EmployeeActivityType : int
        {
            [CodeGuid("{00000001-0000-0000-0000-000000000000}")]
            Type1 = 1,

            [CodeGuid("{00000038-0000-0000-0000-000000000000}")]
            Type2 = 2,

            [CodeGuid("{0000005C-0000-0000-0000-000000000000}")]
            Type3 = 3,

            [CodeGuid("{000000A5-0000-0000-0000-000000000000}")]
            Type4 = 4,

            [CodeGuid("{000000AE-0000-0000-0000-000000000000}")]
            Type5 = 5,

            [CodeGuid("{00000162-0000-0000-0000-000000000000}")]
            Type6 = 6,

            [CodeGuid("{000001F3-0000-0000-0000-000000000000}")]
            Type7 = 7
        }

        #region Объекты Банковская выписка

        public enum CostItem : int
        {
            [EnumTitles("Outcome", "Публикации в газетах")]
            NewspaperPublications = 1,

            [EnumTitles("Outcome", "Почтовые расходы")]
            PostalExpenses = 2,

            [EnumTitles("Outcome", "Транспортные расходы")]
            TransportExpenses = 3,

            [EnumTitles("Outcome", "Вознаграждение АУ")]
            ManagerFee = 4,

            [EnumTitles("Outcome", "Юридическое сопровождение")]
            LegalSupport = 5,

            [EnumTitles("Outcome", "Финанализ")]
            FinancialAnalysis = 6,

            [EnumTitles("Outcome", "Публикации в ЕФРСБ")]
            EfrsbPublications = 7,

            [EnumTitles("Outcome", "Услуги банка")]
            BankServices = 31,

            [EnumTitles("Outcome", "Услуги нотариуса")]
            NotaryServices = 32,

            [EnumTitles("Outcome", "Вознаграждение АУ")]
            ManagerFee2 = 8,

            [EnumTitles("Outcome", "Услуги банка")]
            BankServices2 = 9,

            [EnumTitles("Outcome", "Госпошлина (суд)")]
            CourtFee = 10,

            [EnumTitles("Outcome", "Услуги по бухгалтерскому сопровождению")]
            AccountingServices = 11,

            [EnumTitles("Outcome", "Текущая зарплата работников компании")]
            Salary = 12,

            [EnumTitles("Outcome", "НДФЛ")]
            IncomeTax = 14,

            [EnumTitles("Outcome", "Страховые взносы")]
            InsuranceContributions = 15,

            [EnumTitles("Outcome", "Прочие налоги")]
            OtherTaxes = 16,

            [EnumTitles("Outcome", "Хозяйственные расходы")]
            HouseholdExpenses = 17,

            [EnumTitles("Outcome", "Услуги нотариуса")]
            NotaryServices2 = 18,

            [EnumTitles("Outcome", "Оценка")]
            Valuation = 19,

            [EnumTitles("Outcome", "Услуги по межеванию земельных участков")]
            LandSurveying = 21,

            [EnumTitles("Outcome", "Услуги БТИ")]
            BtiServices = 22,

            [EnumTitles("Outcome", "Госпошлина (Росреестр)")]
            RegistryFee = 23,

            [EnumTitles("Outcome", "Услуги по формированию архива")]
            ArchiveServices = 24,

            [EnumTitles("Outcome", "Услуги по хранению, охране")]
            StorageAndSecurity = 25,

            [EnumTitles("Outcome", "Расходы на проведение торгов")]
            AuctionExpenses = 26,

            [EnumTitles("Outcome", "Погашение требований кредиторов")]
            CreditorClaimsRepayment = 27,

            [EnumTitles("Income", "Операции с дебиторской задолжностью")]
            ReceivablesOperations = 30,

            [EnumTitles("Outcome", "Вознаграждение АУ")]
            ManagerFee3 = 28,

            [EnumTitles("Outcome", "Вознаграждение АУ")]
            ManagerFee4 = 42,

            [EnumTitles("Outcome", "Иные")]
            Other = 29
        }

        #endregion Объекты Банковская выписка

        public enum ListMode : int
        {
            Mode1 = 1,

            Mode2 = 2
        }

        public enum DealType : int
        {
            Type0 = 0,

            Type1 = 1,

            Type2 = 2,

            Type3 = 3,

            Type4 = 4,

            Type5 = 5,

            Type6 = 6
        }

        public enum DeadlineKind : int
        {
            [EnumTitles("STRICT", "дату")]
            Strict = 0,

            [EnumTitles("FUZZY", "событие")]
            Fuzzy = 1
        }

        #region Справочники карточки имущества.

        public enum OwnershipForm : int
        {
            [EnumTitles("Individual", "Индивидуальная")]
            Individual = 0,

            [EnumTitles("Shared", "Долевая")]
            Shared = 1,

            [EnumTitles("Joint", "Совместная")]
            Joint = 2
        }

        #region Валюты

        /// <summary>
        ///     Валюты.
        /// </summary>
        public enum CurrencyType : int
        {
            [EnumTitles("RUB", "Рубль")]
            Rub = 0,

            [EnumTitles("USD", "Доллар")]
            Usd = 1,

            [EnumTitles("EUR", "Евро")]
            Eur = 2
        }

        #endregion Валюты

        public enum RegistrationMark : int
        {
            NotRegistered = 0,

            Registered = 1
        }

        #region Правила переноса даты

        /// <summary>
        ///     Правила переноса даты.
        /// </summary>
        public enum BusinessDayRule : int
        {
            [EnumTitles("NullDay", "")]
            NullDay = 0,

            [EnumTitles("BeforeDay", "до выходного/праздника")]
            BeforeDay = 1,

            [EnumTitles("AfterDay", "после выходного/праздника")]
            AfterDay = 2,

            [EnumTitles("DayToDay", "день в день")]
            DayToDay = 3
        }

        #endregion Правила переноса даты
        #endregion


        /// <summary>
        ///     Справочник возможных видов затрат имущества.
        /// </summary>
        public enum ExpenseCategory : int
        {
            [EnumTitles("IndependentEvaluation", "Независимая оценка")]
            IndependentEvaluation = 1,

            [EnumTitles("PaymentForActivities", "Оплата деятельности лиц, привлеченных арбитражным управляющим для обеспечения исполнения возложенных на него обязанностей в деле о банкротстве")]
            PaymentForActivities = 2,

            [EnumTitles("PreparingDocumentsForArchiving", "Расходы на подготовку документов к сдаче в архив")]
            PreparingDocumentsForArchiving = 3,

            [EnumTitles("ConductingAnAnalysisOfTheFinancialCondition", "Расходы на проведение анализа финансового состояния")]
            ConductingAnAnalysisOfTheFinancialCondition = 4,

            [EnumTitles("ConductingAnAudit", "Расходы на проведение аудиторской проверки")]
            ConductingAnAudit = 5,

            [EnumTitles("OperatingExpenses", "Расходы на производственную деятельность")]
            OperatingExpenses = 6,

            [EnumTitles("RegistrationActivityWithLand", "Расходы на регистрационные действия с землёй")]
            RegistrationActivityWithLand = 7,

            [EnumTitles("RegistrationActivityWithRealEstate", "Расходы на регистрационные действия с недвижимым имуществом")]
            RegistrationActivityWithRealEstate = 8,

            [EnumTitles("PropertyStorageCosts", "Расходы на хранение имущества")]
            PropertyStorageCosts = 9,

            [EnumTitles("BankServices", "Услуги банка")]
            BankServices = 10,

            [EnumTitles("NotarialServices", "Услуги нотариуса")]
            NotarialServices = 11
        }

        public enum DataRateMethod : int
        {
            [CodeGuid("{0000291f-0000-0000-0000-000000000000}")]
            Method0 = 0,

            [CodeGuid("{00002921-0000-0000-0000-000000000000}")]
            Method1 = 1,

            [CodeGuid("{00002925-0000-0000-0000-000000000000}")]
            Method2 = 2,

            [CodeGuid("{00002923-0000-0000-0000-000000000000}")]
            Method3 = 3,

            [CodeGuid("{0000291b-0000-0000-0000-000000000000}")]
            Method4 = 4,

            [CodeGuid("{0000291d-0000-0000-0000-000000000000}")]
            Method5 = 5
        }

        public enum PurchaseOrgan : int
        {
            [CodeGuid("{000001c7-0000-0000-0000-000000000000}")]
            Organ0 = 0,

            [CodeGuid("{000001c8-0000-0000-0000-000000000000}")]
            Organ1 = 1
        }

        public enum QueryBuilderMode : int
        {
            Mode0 = 0,

            Mode1 = 1,

            Mode2 = 2,

            Mode3 = 3
        }

        public enum CultureMode : int
        {
            Mode0 = 0,

            Mode1 = 1,

            Mode2 = 2,

            Mode3 = 3,

            Mode4 = 4,

            Mode5 = 5,

            Mode6 = 6
        }

        public enum BankEventKind : int
        {
            Event11 = 11,
            Event12 = 12,
            Event13 = 13,
            Event14 = 14,
            Event15 = 15
        }
    }
}
