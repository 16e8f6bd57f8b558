/*
 * Maps a manager's record and the procedure record into the report's manager model, with nested
 * SRO, insurance and additional-insurance blocks. One overload loads the manager by the procedure
 * row's manager id; the other reads both rows from a preloaded buffer. The mapping that follows is
 * the same in both. Nullable columns become null when they are null in the dataset, and the e-mail
 * is taken from the procedure first.
 */
using GARTARO.ReportPreviewPersonal.Report.Helpers;
using GARTARO.ReportPreviewPersonal.Report.Models;
using OBVEVO.Data.BO;
using static OBVEVO.Data.ManagerProcedureDS;
using static OBVEVO.Data.InternalDS;
using Newtonsoft.Json;
using System;
using OBVEVO.Domain.Procedures;
using OBVEVO.Data;
using GARTARO.ReportPreviewPersonal.Models;

namespace GARTARO.ReportPreviewPersonal.Report.DataCollect
{
    public class ManagerData
    {
        public static Управляющий Collect(ManagerProcedureRow manProcRow)
        {
            // Takes the first row of the lookup result, so the procedure row's manager id must
            // match an existing manager.
            var manager = ManagerBO.GetById(manProcRow.manager_id).Manager[0];

            // Every SRO field comes from the manager row, not from the procedure.
            var сро_текущ = new СРО()
            {
                Название = !manager.IsmemberofNull() ? manager.memberof : null,
                Адрес = !manager.Issro_addressNull() ? manager.sro_address : null,
                ИНН = !manager.Issro_innNull() ? manager.sro_inn : null,
                ЕГРСРОАУ = !manager.Ismember_noNull() ? manager.member_no : null
            };
            // The insurer INN is not read from either row and is set to null in both insurance
            // blocks.
            var страхование_текущ = new Страхование()
            {
                Страховщик = !manager.Isensurence_nameNull() ? manager.ensurence_name : null,
				ИНН = null,
                Договор = !manager.Isensurence_numberNull() ? manager.ensurence_number : null
            };
            // Additional insurance belongs to the procedure, so it is read from the procedure row,
            // while the main insurance comes from the manager row.
            var страхование_доп = new Страхование()
            {
                Страховщик = !manProcRow.Isensurence_dop_nameNull() ? manProcRow.ensurence_dop_name : null,
				ИНН = null,
                Договор = !manProcRow.Isensurence_dop_numberNull() ? manProcRow.ensurence_dop_number : null
            };

            // The procedure's own e-mail takes precedence. Only a null or empty value falls back
            // to the manager's e-mail, which may itself be null.
            var emailManager = manProcRow.manager_email;
            if(String.IsNullOrEmpty(emailManager))
            {
                emailManager = !manager.IsemailNull() ? manager.email : null;
            }

            // Страховки receives the stored insurance JSON text as is, without parsing it.
            return new Управляющий()
            {
                Фамилия = manager.lastname,
                Имя = manager.firstname,
                Отчество = manager.middlename,
                ИНН = !manager.IsinnNull() ? manager.inn : null,
                Адрес_корреспонденции = !manager.Isc_addressNull() ? manager.c_address : null,
                СРО = сро_текущ,
                Страхование = страхование_текущ,
                Доп_страхование = страхование_доп,
                Страховки = !manager.Isinsurance_jsonNull() ? manager.insurance_json : null,
                Место_составления = !manager.Isa_cityNull() ? manager.a_city : null,
                Электронная_почта = emailManager
            };
        }

        public static Управляющий Collect(ManagerReportPreviewDataBuffer dataBuffer)
        {
            // Both rows come from the buffer, so no database call is made here and the buffer must
            // already hold them.
            var manager = dataBuffer.ManagerRow;
            var manProcRow = dataBuffer.ManagerProcedureRow;

            var сро_текущ = new СРО()
            {
                Название = !manager.IsmemberofNull() ? manager.memberof : null,
                Адрес = !manager.Issro_addressNull() ? manager.sro_address : null,
                ИНН = !manager.Issro_innNull() ? manager.sro_inn : null,
                ЕГРСРОАУ = !manager.Ismember_noNull() ? manager.member_no : null
            };
            var страхование_текущ = new Страхование()
            {
                Страховщик = !manager.Isensurence_nameNull() ? manager.ensurence_name : null,
                ИНН = null,
                Договор = !manager.Isensurence_numberNull() ? manager.ensurence_number : null
            };
            var страхование_доп = new Страхование()
            {
                Страховщик = !manProcRow.Isensurence_dop_nameNull() ? manProcRow.ensurence_dop_name : null,
                ИНН = null,
                Договор = !manProcRow.Isensurence_dop_numberNull() ? manProcRow.ensurence_dop_number : null
            };

            var emailManager = manProcRow.manager_email;
            if (String.IsNullOrEmpty(emailManager))
            {
                emailManager = !manager.IsemailNull() ? manager.email : null;
            }

            return new Управляющий()
            {
                Фамилия = manager.lastname,
                Имя = manager.firstname,
                Отчество = manager.middlename,
                ИНН = !manager.IsinnNull() ? manager.inn : null,
                Адрес_корреспонденции = !manager.Isc_addressNull() ? manager.c_address : null,
                СРО = сро_текущ,
                Страхование = страхование_текущ,
                Доп_страхование = страхование_доп,
                Страховки = !manager.Isinsurance_jsonNull() ? manager.insurance_json : null,
                Место_составления = !manager.Isa_cityNull() ? manager.a_city : null,
                Электронная_почта = emailManager
            };
        }
    }
}
