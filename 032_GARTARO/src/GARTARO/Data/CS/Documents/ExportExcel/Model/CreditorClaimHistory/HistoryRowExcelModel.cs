/*
 * Reads one claim history record from a data reader into typed properties, matching columns by
 * name. The reader must already be positioned on a row, because only the current record is read.
 * Null columns and unknown names are skipped, so their properties keep defaults such as
 * Guid.Empty, 0 or null. The builder flag comes from the caller, not from the row.
 */
using OBVEVO.Data.BO;
using System;
using System.Data;

namespace GARTARO.Data.CS.Documents.ExportExcel.Model.CreditorClaimHistory
{
	/// <summary>
	/// Строка-запись истории требования кредитора
	/// </summary>
	public class HistoryRowExcelModel
	{
        /// <summary>
        /// Guid кредитора
        /// </summary>
        public Guid ContactId { get; set; }

        /// <summary>
        /// Guid строки требования
        /// </summary>
        public Guid ClaimId { get; set; }

        /// <summary>
        /// Guid строки требования (основной) в группе
        /// </summary>
        public Guid ClaimGroupId { get; set; }

        /// <summary>
        /// Guid строки требования (вторичной) из строки истории в группе
        /// </summary>
        public Guid ClaimRefId { get; set; }

        /// <summary>
        /// Очередь требования
        /// </summary>
        public int ClaimQueue { get; set; }

        /// <summary>
        /// Обеспеченная\неоедсечнная требования
        /// </summary>
        public int ClaimPart { get; set; }

        /// <summary>
        /// Требование строитиеля
        /// </summary>
        public bool IsBuilder { get; set; }

        /// <summary>
        /// Сумма требования
        /// </summary>
        public decimal ClaimSum { get; set; }

        /// <summary>
        /// Дата выплаты
        /// </summary>
        public DateTime PaidDate { get; set; }

        /// <summary>
        /// Сумма выплаты
        /// </summary>
        public decimal PaidSum { get; set; }

        /// <summary>
        /// ИНН
        /// </summary>
        public string INN { get; set; }

        /// <summary>
        /// ОГРН или ОГРНИП
        /// </summary>
        public string OGRN { get; set; }

		public HistoryRowExcelModel(IDataReader reader, bool isBuilder)
		{
            for (int i = 0; i < reader.FieldCount; i++)
            {
                // A DBNull value never reaches the typed getters below; the property keeps its
                // default.
                if (reader.IsDBNull(i)) continue;

                var name = reader.GetName(i);

                switch (name)
                {
                    case "contact_id":
                        ContactId = reader.GetGuid(i);
                        break;
                    case "claim_id":
                        ClaimId = reader.GetGuid(i);
                        break;
                    case "claim_group_id":
                        ClaimGroupId = reader.GetGuid(i);
                        break;
                    case "claim_ref_id":
                        ClaimRefId = reader.GetGuid(i);
                        break;
                    case "inn":
                        INN = reader.GetString(i);
                        break;
                    case "ogrn":
                        OGRN = reader.GetString(i);
                        break;
                    case "claim_queue":
                        // Only byte and short values are taken. A value of any other type, such as
                        // int, is skipped and ClaimQueue stays 0. Here continue moves on to the
                        // next column, which has the same effect as break.
                        var queue = reader.GetValue(i);
                        switch (queue)
                        {
                            case byte q: ClaimQueue = q; break;
                            case short q: ClaimQueue = q; break;
                            default: continue;
                        }
                        break;
                    case "claim_part":
                        // Same rule as for claim_queue: a short 2 sets ClaimPart to 2, while an
                        // int 2 leaves it at 0.
                        var part = reader.GetValue(i);
                        switch (part)
                        {
                            case byte p: ClaimPart = p; break;
                            case short p: ClaimPart = p; break;
                            default: continue;
                        }
                        break;
                    case "claim_sum":
                        // The sum and paid columns use typed getters, so the reader must return
                        // decimal and DateTime values for them.
                        ClaimSum = reader.GetDecimal(i);
                        break;
                    case "hist_paid_date":
                        PaidDate = reader.GetDateTime(i);
                        break;
                    case "hist_paid_sum":
                        PaidSum = reader.GetDecimal(i);
                        break;
                    default: continue;
                }
            }

            // A row that refers to another claim ends with part 3, which overrides any claim_part
            // read above. GetQueueValue then adds the ", мораторные проценты" suffix for queues
            // that take a part.
            if (ClaimRefId != Guid.Empty)
                ClaimPart = 3; // mp percents

            // Set after the loop, so no column of the row can change it.
            IsBuilder=isBuilder;
        }
    }
}
