using System.Data;
using OBVEVO.Data.DAO;

namespace GARTARO.Data.CS.ItemListCreditorClaim.DAO
{
    public class ItemListCreditorClaimDAO : BaseDAO
    {
        #region IDbCommand methods

        public IDbCommand SelectAllWithInfoByitemId
        {
            get
            {
                // Left joins keep links whose claim, registry or creditor was removed; the claim_
                // columns are then null. C is Creditor matched through the registry's contact_id.
                return CreateDbCommand("SELECT ILCC.*, CR.queue AS claim_queue, C.name AS claim_creditor_name, CC.commitment AS claim_commitment, CC.claim_sum AS claim_sum, CC.claim_date AS claim_date FROM((ItemListCreditorClaim AS ILCC "
                    +"LEFT JOIN CreditorClaim AS CC ON CC.claim_id = ILCC.claim_id) LEFT JOIN CreditorRegistry AS CR ON CR.registry_id = CC.registry_id) "
                +"LEFT JOIN Creditor C ON CR.contact_id = C.contact_id "
                +"WHERE ILCC.item_id = @item_id");
            }
        }

        // Основные штуки. Работа с БД

        /// <summary>
		/// Запрос на получение всех записей с заданым claim id
		/// </summary>
        public IDbCommand SelectAllByClaimIdCommand
        {
            get
            {
                return CreateDbCommand("SELECT * FROM ItemListCreditorClaim WHERE claim_id = @claim_id");
            }
        }

        /// <summary>
        /// Запрос на получение количества записей в таблицу с заданым claim id
        /// </summary>
        public IDbCommand CountByClaimId
        {
            get
            {
                // Returns the number of items linked to the claim; zero means the claim has no
                // items.
                return CreateDbCommand("SELECT COUNT(*) FROM ItemListCreditorClaim WHERE claim_id = @claim_id");
            }
        }


        /// <summary>
        /// Запрос на добавление записи в таблицу 
        /// </summary>
        public IDbCommand InsertByClaimIdAndItemIdCommand
        {
            get
            {
                // No duplicate check is made here; inserting the same claim/item pair twice stores
                // two rows unless the table forbids it, and a pair delete then removes both.
                return CreateDbCommand("INSERT INTO ItemListCreditorClaim (claim_id, item_id) VALUES (@claim_id, @item_id)");
            }
        }

        /// <summary>
        /// Запрос на удаление записи из таблицы 
        /// </summary>
        public IDbCommand DeleteByClaimIdAndItemIdCommand
        {
            get
            {
                return CreateDbCommand("DELETE FROM ItemListCreditorClaim WHERE claim_id = @claim_id AND item_id = @item_id");
            }
        }

        /// <summary>
        /// Запрос на удаление записи из таблицы 
        /// </summary>
        public IDbCommand DeleteAllByClaimIdCommand
        {
            get
            {
                // Removes all item links of one claim; use before deleting the claim itself.
                return CreateDbCommand("DELETE FROM ItemListCreditorClaim WHERE claim_id = @claim_id");
            }
        }

        /// <summary>
        /// Запрос на удаление записи из таблицы 
        /// </summary>
        public IDbCommand DeleteAllByItemIdCommand
        {
            get
            {
                // Removes all claim links of one item.
                return CreateDbCommand("DELETE FROM ItemListCreditorClaim WHERE item_id = @item_id");
            }
        }
        #endregion //IDbCommand methods


        public IDbCommand GetSumHistbyClaimIdCommand
        {
            get
            {
                // SUM over no rows yields null rather than zero, so a claim without history must
                // be handled as DBNull by the caller.
                return CreateDbCommand("SELECT SUM(sum_paid) FROM CreditorClaimHistory WHERE claim_id =@claim_id");
            }
        }


        #region constructor
        /// <summary>
        /// Unlike the register DAOs, this one sets no Insert, Update or Delete commands; all writes
        /// go through the command properties above.
        /// </summary>
        public ItemListCreditorClaimDAO(IDbConnection conn) : base(ref conn)
        {
            // Определяем имя таблицы
            oleDBDA.TableMappings.Add("Table", TABLE_NAME);
        }
        #endregion //constructor

    }
}
