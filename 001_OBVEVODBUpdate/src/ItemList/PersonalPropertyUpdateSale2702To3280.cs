using System;
using System.Data;
using log4net;

namespace OBVEVO.DBUpdate.ItemList
{
    /// <summary>
    /// Update step to 3.280 of the citizen's property (ItemList rows with is_personal): the flag
    /// that the price of a sold item was paid (is_sale_paid), new in 3.280, is set for the items
    /// already sold before it; items not sold keep it empty.
    /// </summary>
    public class PersonalPropertyUpdateSale2702To3280
    {
        private static ILog log = LogManager.GetLogger(typeof(PersonalPropertyUpdateSale2702To3280));
        private readonly IDbConnection _connection;
        private readonly IDbTransaction _updateTrans;

        public PersonalPropertyUpdateSale2702To3280(IDbConnection conn, IDbTransaction updateTrans)
        {
            _connection = conn;
            _updateTrans = updateTrans;
        }

        public void Update()
        {
            log.Info("Начало обновления данных о продаже объектов имущества гражданина до 3.28.0.0");
            try
            {
                int count = StepCommands.Execute(_connection, _updateTrans,
                    "UPDATE ItemList SET is_sale_paid = @paid WHERE is_personal = @personal AND item_sold = @sold AND is_sale_paid IS NULL",
                    "@paid", true, "@personal", true, "@sold", true);
                log.InfoFormat("Отмечено оплаченных продаж имущества гражданина: {0}", count);
            }
            catch (Exception ex)
            {
                throw new Exception("Ошибка при обновлении данных о продаже объектов имущества гражданина до версии 3.28.0.0", ex);
            }
        }
    }
}
