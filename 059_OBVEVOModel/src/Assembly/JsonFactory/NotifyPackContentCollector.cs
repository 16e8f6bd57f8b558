/*
 * Builds the creditor data for a notification pack from a dictionary of arguments. The constructor
 * loads the assembly by its ID, takes the manager procedure linked to it and settles the assembly
 * date. GetContent then picks builder or third-stage creditor output for that procedure and date.
 */
using System;
using System.Collections.Generic;
using OBVEVO.Model.Assembly.Interfaces;
using OBVEVO.Data.BO;
using OBVEVO.Data.AssemblyDSTableAdapters;
using System.Data.SqlClient;
using OBVEVO.Data;
using OBVEVO.Data.ManagerProcedure.Controllers;
using OBVEVO.Data.ManagerProcedure;
using OBVEVO.Data.ManagerProcedureDSTableAdapters;

namespace OBVEVO.Model.Assembly.JsonFactory
{
    /// <summary>
    /// Класс для формирования данных по кредиторам
    /// </summary>
    public class NotifyPackContentCollector : IContentCollector
    {
        private readonly DateTime _assemblyDate;
        private readonly Guid _managerprocedureID;
        private readonly AssemblyDS.AssemblyRow _assembly;
        private readonly ManagerProcedureDS.ManagerProcedureRow _managerprocedure;
        /// <summary>
        /// создание конструктора
        /// </summary>
        public NotifyPackContentCollector(IDictionary<string, string> args)
        {
            try
            {
                // A missing key or a malformed GUID throws here, and the catch below rewraps it
                // like any other failure in the constructor.
                var bo = AssemblyBO.GetByID(new Guid(args["idСобрания"]));
                if(bo.Assembly[0]!=null)
                    _assembly = bo.Assembly[0];
                if(_assembly!=null)
                {
                    // Without an assembly, both procedure fields keep their defaults: the ID stays
                    // Guid.Empty and the procedure row stays null.
                    _managerprocedureID = _assembly.manproc_id;
                    _managerprocedure = ManagerProcedureBO.GetByManProcId(_managerprocedureID).ManagerProcedure[0];
                    
                }
                //Если дата в параметрах есть и она верна - тогда получаем её из параметров
                if (!DateTime.TryParse(args["датаСобрания"], out _assemblyDate))
                {
                     //если есть собрание и в нем указана дата собрания
                     if (_assembly != null && !_assembly.Isassembly_dateNull())
                         _assemblyDate = _assembly.assembly_date;
                     else//если даты ы параметрах нет и собрания тоже
                         _assemblyDate = DateTime.Now;
                }
                              
            }
            catch (Exception e)
            {
                throw new Exception("Ошибка при получении собрания по его ID", e);
            }
        }
        /// <summary>
        /// Формирует коллекцию по кредиторам для комплекта уведомлений
        /// </summary>
        public object GetContent()
        {
            return new
            {
                cr = GetCreditorsInfoNotify(_managerprocedureID, _assemblyDate)
            };
        }
        private string GetCreditorsInfoNotify(Guid manprocid, DateTime createDate)
        {
            // Builder debtors get the builders' creditor list and all others get the third-stage
            // list. This reads _managerprocedure, so it needs the row set in the constructor.
            if (DeptorBO.IsBuilder(_managerprocedure.deptor_id, null))
                return JsonDBFactory.GetCreditorsBuildersForNotification(manprocid, createDate);
            else
                return JsonDBFactory.GetCreditorsThirdStageForNotification(manprocid, createDate);
        }

    }
}
