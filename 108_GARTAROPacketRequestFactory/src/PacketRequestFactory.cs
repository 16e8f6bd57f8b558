/*
 * Builds packet request controllers and external wrappers, either from a database connection or
 * from data access objects the caller supplies, using three nested static factories. DataFactory
 * makes a new DAO on each call over the given connection. CoreFactory and ExternalFactory ask it
 * for one union or bank DAO and one request-settings DAO, then pass that single union or bank DAO
 * into every DAO slot of the controller. ExternalFactory then wraps a controller in an external
 * object and uses the same controller instance as its content collector. No factory holds fields,
 * so each call builds new objects and nothing is cached between calls.
 */
using GARTARO.PacketRequest.Core;
using GARTARO.PacketRequest.Core.Interfaces;
using GARTARO.PacketRequest.Core.UnionPacketRequest;
using GARTARO.PacketRequest.Core.BankPacketRequest;
using GARTARO.PacketRequest.Data;
using GARTARO.PacketRequest.Forms;
using GARTARO.PacketRequest.Forms.Interfaces;
using OBVEVO.Domain.PacketRequest;
using GARTARO.PacketRequest.Data.Interfaces;
using System.Data;
using OBVEVO.Domain.DebtorFamily.Spouse;
using GARTARO.PacketRequest.Core.MeasuresText;

namespace GARTARO.PacketRequest.Factory
{
    /// <summary>
    /// Has no members of its own. It only groups the nested factories, which callers reach as
    /// PacketRequestFactory.CoreFactory, PacketRequestFactory.DataFactory and
    /// PacketRequestFactory.ExternalFactory.
    /// </summary>
    public static class PacketRequestFactory
    {
        #region Class CoreFactory

        /// <summary>
        /// Returns controllers and measure builders through their interfaces, so callers never
        /// depend on the concrete classes built here.
        /// </summary>
        public static class CoreFactory
        {
            #region Functions

            #region Union Packet Request Controller

            /// <summary>
            /// The same UnionPacketRequestDAO instance fills all six DAO parameters, so it must be
            /// usable as each of those types, and every read goes through the one connection. A
            /// separate RequestSettingsDAO is opened on that same connection.
            /// </summary>
            public static IUnionPacketRequestController BuildUnionPacketRequestController(IDbConnection connection,
                                                                                          IPacketRequestBridge bridge)
            {
                // Created once and reused for each slot below, so the six roles share one object
                // instead of six independent DAOs.
                UnionPacketRequestDAO unionPacketRequestDAO = PacketRequestFactory.DataFactory.GetUnionPacketRequestDAO(connection);

                IRequestSettingsDAO<RequestSetting> requestSettingsDAO
                    = PacketRequestFactory.DataFactory.GetRequestSettingsDAO(connection);

                return new UnionPacketRequestController(unionPacketRequestDAO, // IDebtorDAO
                                                        unionPacketRequestDAO, // IManagerDAO   
                                                        unionPacketRequestDAO, // IManagerProcedureDAO
                                                        unionPacketRequestDAO, // ISpouseDAO
                    unionPacketRequestDAO,     // IDebtorSpouseDAO
                                                        unionPacketRequestDAO, // IRelativeWorkerDAO                
                                                        requestSettingsDAO,
                                                        bridge);
            }

            /// <summary>
            /// For callers that supply each DAO separately, such as a mix of DAO types. Arguments
            /// pass through in the same order with no checks, so a null reaches the controller
            /// constructor unchanged.
            /// </summary>
            public static IUnionPacketRequestController BuildUnionPacketRequestController(IDebtorDAO<DebtorInfo> debtorDAO,
                                                                                          IManagerDAO<ManagerInfo> managerDAO,
                                                                                          IManagerProcedureDAO<ManagerProcedureInfo> managerProcedureDAO,
                                                                                          ISpouseDAO<SpouseInfo> spouseDAO,
                                                                                          ISpouseDAO<Spouse> debtorSpouseDAO,
                                                                                          IRelativePersonDAO<ChildInfo> childDAO,
                                                                                          IRequestSettingsDAO<RequestSetting> requestSettingsDAO,
                                                                                          IPacketRequestBridge bridge)
            {
                return new UnionPacketRequestController(debtorDAO,
                                                        managerDAO,
                                                        managerProcedureDAO,
                                                        spouseDAO,
                                                        debtorSpouseDAO,
                                                        childDAO,
                                                        requestSettingsDAO,
                                                        bridge);
            }

            #endregion

            #region Bank Packet Request Controller

            /// <summary>
            /// Bank counterpart of the connection-based union builder. One BankPacketRequestDAO
            /// fills all six DAO slots, with the sixth being the debtor account slot instead of the
            /// child slot. A settings DAO is opened on the same connection.
            /// </summary>
            public static IBankPacketRequestController BuildBankPacketRequestController(IDbConnection connection,
                                                                                        IPacketRequestBridge bridge)
            {
                BankPacketRequestDAO bankPacketRequestDAO = PacketRequestFactory.DataFactory.GetBankPacketRequestDAO(connection);

                IRequestSettingsDAO<RequestSetting> requestSettingsDAO
                    = PacketRequestFactory.DataFactory.GetRequestSettingsDAO(connection);

                return new BankPacketRequestController(bankPacketRequestDAO, // IDebtorDAO
                                                       bankPacketRequestDAO, // IManagerDAO   
                                                       bankPacketRequestDAO, // IManagerProcedureDAO
                                                       bankPacketRequestDAO, // ISpouseDAO
                                                       bankPacketRequestDAO,     // IDebtorSpouseDAO
                                                       bankPacketRequestDAO, // IDebtorAccountDAO
                                                       requestSettingsDAO,
                                                       bridge);
            }

            /// <summary>
            /// Pass-through overload that differs from the union one only in its sixth parameter,
            /// an account requisites DAO in place of the child DAO.
            /// </summary>
            public static IBankPacketRequestController BuildBankPacketRequestController(IDebtorDAO<DebtorInfo> debtorDAO,
                                                                                        IManagerDAO<ManagerInfo> managerDAO,
                                                                                        IManagerProcedureDAO<ManagerProcedureInfo> managerProcedureDAO,
                                                                                        ISpouseDAO<SpouseInfo> spouseDAO,
                                                                                        ISpouseDAO<Spouse> debtorSpouseDAO,
                                                                                        IDebtorAccountDAO<AccountRequisitesInfo> debtorAccountDAO,
                                                                                        IRequestSettingsDAO<RequestSetting> requestSettingsDAO,
                                                                                        IPacketRequestBridge bridge)
            {
                return new BankPacketRequestController(debtorDAO,
                                                       managerDAO,
                                                       managerProcedureDAO,
                                                       spouseDAO,
                                                       debtorSpouseDAO,
                                                       debtorAccountDAO,
                                                       requestSettingsDAO,
                                                       bridge);
            }

            #endregion

            #region Packet Measure Builder

            /// <summary>
            /// Delegates to MeasureBuilderFactory, so the builder returned for a given request type
            /// is decided there and not here.
            /// </summary>
            public static IPacketRequestMeasureBuilder BuildPacketRequestMeasureBuilder(RequestTypeEnum requestType)
            {
                return MeasureBuilderFactory.BuildPacketRequestMeasureBuilder(requestType);
            }

            #endregion

            #region About who request

            /// <summary>
            /// Always passes null as the helper's second argument, so callers of this method can
            /// supply only the person array.
            /// </summary>
            public static AboutWhoRequest BuildAboutWhoRequest(PersonInfo[] person)
            {
                return AboutWhoRequestHelper.GetAboutWhoRequest(person, null);
            }

            #endregion

            #endregion
        }

        #endregion //  class CoreFactory Factory
        
        #region Class DataFactory

        /// <summary>
        /// Each method constructs a new DAO over the connection it is given and keeps no reference
        /// to it. Two calls with the same connection therefore yield two separate DAO objects that
        /// share that connection.
        /// </summary>
        public static class DataFactory
        {
            #region Functions

            public static UnionPacketRequestDAO GetUnionPacketRequestDAO(IDbConnection connection)
            {
                return new UnionPacketRequestDAO(connection);
            }

            public static BankPacketRequestDAO GetBankPacketRequestDAO(IDbConnection connection)
            {
                return new BankPacketRequestDAO(connection);
            }

            /// <summary>
            /// Returned through the generic interface over RequestSetting, which is the type the
            /// controller builders above expect for their settings parameter.
            /// </summary>
            public static IRequestSettingsDAO<RequestSetting> GetRequestSettingsDAO(IDbConnection connection)
                => new RequestSettingsDAO(connection);

            /// <summary>
            /// Returns a new PacketRequestDAO through its generic interface over debtor, manager
            /// and manager procedure info.
            /// </summary>
            public static IPacketRequestDAO<DebtorInfo, ManagerInfo, ManagerProcedureInfo> GetPacketRequestDAO(IDbConnection connection)
                => new PacketRequestDAO(connection);

            #endregion
        }

        #endregion

        #region Class ExternalFactory

        /// <summary>
        /// Pairs a controller with a content collector to build the external objects, either from
        /// given instances or from a connection.
        /// </summary>
        public static class ExternalFactory
        {
            #region Functions

            /// <summary>
            /// requestTypeEnums defaults to null and isOnlySpouses to false. Both are handed
            /// unchanged to the UnionPacketRequestExternal constructor.
            /// </summary>
            public static IUnionPacketRequestExternal BuildUnionPacketRequestExternal(IUnionPacketRequestController controller,
                IPacketRequestContentCollector<UnionPacketRequestInfo> contentCollector, RequestTypeEnum[] requestTypeEnums = null, 
                bool isOnlySpouses = false)
            {
                return new UnionPacketRequestExternal(controller, contentCollector, requestTypeEnums, isOnlySpouses);
            }

            public static IUnionPacketRequestExternal BuildUnionPacketRequestExternal(IDbConnection connection,
                IPacketRequestBridge bridge, RequestTypeEnum[] requestTypeEnums = null, 
                bool isOnlySpouses = false)
            {
                // Uses this class's internal builder rather than CoreFactory's, because it returns
                // the concrete UnionPacketRequestController instead of the interface, and the next
                // line needs that concrete type.
                UnionPacketRequestController controller = BuildUnionPacketRequestController(connection, bridge);

                // The one controller object fills both the controller and content collector
                // arguments. This compiles only because UnionPacketRequestController converts to
                // IPacketRequestContentCollector<UnionPacketRequestInfo>, and the call resolves to
                // the overload above.
                return BuildUnionPacketRequestExternal(controller, controller, requestTypeEnums, isOnlySpouses);
            }

            /// <summary>
            /// Same wiring as CoreFactory.BuildUnionPacketRequestController, with one DAO in all
            /// six slots plus a settings DAO, but internal and typed as the concrete class. A
            /// change to the wiring in one copy does not reach the other, so the two must be kept
            /// in step.
            /// </summary>
            internal static UnionPacketRequestController BuildUnionPacketRequestController(IDbConnection connection,
                                                                                           IPacketRequestBridge bridge)
            {
                UnionPacketRequestDAO unionPacketRequestDAO = PacketRequestFactory.DataFactory.GetUnionPacketRequestDAO(connection);

                IRequestSettingsDAO<RequestSetting> requestSettingsDAO
                    = PacketRequestFactory.DataFactory.GetRequestSettingsDAO(connection);

                return new UnionPacketRequestController(unionPacketRequestDAO, // IDebtorDAO
                                                        unionPacketRequestDAO, // IManagerDAO   
                                                        unionPacketRequestDAO, // IManagerProcedureDAO
                                                        unionPacketRequestDAO, // ISpouseDAO
                    unionPacketRequestDAO,     // IDebtorSpouseDAO
                                                        unionPacketRequestDAO, // IRelativeWorkerDAO                
                                                        requestSettingsDAO,
                                                        bridge);
            }

            /// <summary>
            /// Unlike the union overload, it takes no request types or spouse flag and passes only
            /// the controller and collector on.
            /// </summary>
            public static IBankPacketRequestExternal BuildBankPacketRequestExternal(IBankPacketRequestController controller,
                IPacketRequestContentCollector<BankPacketRequestInfo> contentCollector)
            {
                return new BankPacketRequestExternal(controller, contentCollector);
            }

            public static IBankPacketRequestExternal BuildBankPacketRequestExternal(IDbConnection connection,
                IPacketRequestBridge bridge, RequestTypeEnum[] requestTypeEnums = null, 
                bool isOnlySpouses = false)
            {
                // Gets the concrete BankPacketRequestController from the internal builder below so
                // that it can serve as the content collector too.
                BankPacketRequestController controller = BuildBankPacketRequestController(connection, bridge);

                // Resolves to the two-argument overload. BankPacketRequestController must convert
                // to IPacketRequestContentCollector<BankPacketRequestInfo> for the same instance
                // to fill both roles.
                return BuildBankPacketRequestExternal(controller, controller);
            }

            /// <summary>
            /// Concrete-typed twin of CoreFactory.BuildBankPacketRequestController. Both copies
            /// build one BankPacketRequestDAO and one settings DAO per call on the given connection
            /// and must change together.
            /// </summary>
            internal static BankPacketRequestController BuildBankPacketRequestController(IDbConnection connection, 
                                                                                        IPacketRequestBridge bridge)
            {
                BankPacketRequestDAO bankPacketRequestDAO = PacketRequestFactory.DataFactory.GetBankPacketRequestDAO(connection);

                IRequestSettingsDAO<RequestSetting> requestSettingsDAO
                    = PacketRequestFactory.DataFactory.GetRequestSettingsDAO(connection);

                return new BankPacketRequestController(bankPacketRequestDAO, // IDebtorDAO
                                                       bankPacketRequestDAO, // IManagerDAO   
                                                       bankPacketRequestDAO, // IManagerProcedureDAO
                                                       bankPacketRequestDAO, // ISpouseDAO
                                                       bankPacketRequestDAO,     // IDebtorSpouseDAO
                                                       bankPacketRequestDAO, // IDebtorAccountDAO
                                                       requestSettingsDAO,
                                                       bridge);
            }

            #endregion
        }

        #endregion
    }

}
