using System;
using System.Collections.Generic;
using System.Data;
using OBVEVO.Data;

namespace OBVEVO.DBUpdate.MailUpdate
{
    /// <summary>
    /// Миграция для заполнения нового поля мейл-реестра 'тип оплаты'
    /// для каждого реестра 
    /// </summary>
    public class MailRegistryUpdate31901__3200
    {
        /// <summary>
        /// Stored in MailRegistry.type_payment, whose update parameter is sized 20, so a new value
        /// must fit in 20 characters.
        /// </summary>
        public const string CASHLESS = "cashless";
        public const string FRANKING = "franking";

        /// <summary>
        /// Выполнение обновления
        /// </summary>
        /// <param name="conn">Текущее соединение</param>
        /// <param name="updateTrans">Текущая транзация</param>
        public void Update(IDbConnection conn, IDbTransaction updateTrans)
        {
            // The three steps run in order: the per-registry summary must be complete before any
            // row is changed, and all row changes are written in one batch at the end, inside the
            // caller's transaction.
            try
            {
                //для каждого реестра определить, какие исходящие в него входят
                var dicRegistry = GetMailRegistryResultDictionary(conn, updateTrans);
                //получить все мейл-реестры
                var mailRegistryDS = GetMailRegistries(conn, updateTrans);
                //для каждого мейл-реестра, опираясь на информацию 
                //из dicRegistry поставить type_payment
                SetTypePayment(conn, updateTrans, mailRegistryDS, dicRegistry);
            }
            catch (Exception exc)
            {
                // Every failure, including the BOException thrown by the helpers, is wrapped
                // again, so the caller always gets a BOException with the original as inner
                // exception.
                throw new BOException("Произошла ошибка при изменении типов оплаты в почтовом реестре", exc);
            }
        }
	
        /// <summary>
        /// Для каждого мейл-реестра, в который переданы исходящие, определяет,
        /// входят ли в него исходящие без объявленной ценности, с объявленной ценностью
        /// или и те и другие
        /// </summary>
        /// <param name="conn">текущее соединение</param>
        /// <param name="updateTrans">текущая транзация</param>
        /// <returns>Словарь, в котором ключ - Id мейл-реестра,
        ///          а значение - один из возможных типов {WithoutDeclaring, DeclaringAmount, Combined}</returns>
        private Dictionary<Guid, EnumMailRegistryResult> GetMailRegistryResultDictionary(
            IDbConnection conn, IDbTransaction updateTrans)
        {
            // Registries with no outgoing mail never get a key here; SetTypePayment treats them as
            // a separate case.
            var retDict = new Dictionary<Guid, EnumMailRegistryResult>();
            const string commandString = "SELECT mail_registry_id, declared_amount FROM MailOut WHERE " +
                                         "mail_registry_id IS NOT NULL";

            try
            {
                //получаем все записи передаваемых в мейл-реестр исходящих
                using (IDbCommand command = conn.CreateCommand())
                {
                    command.CommandText = commandString;
                    command.Transaction = updateTrans;

                    using (IDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            Guid registryId = reader.GetGuid(0);

                            // A NULL declared_amount counts as zero, so such a letter is treated
                            // as having no declared value.
                            decimal declaredAmount = 0;
                            if (!reader.IsDBNull(1))
                            {
                                declaredAmount = reader.GetDecimal(1);
                            }

                            //если запись с mail_registry_id уже есть
                            //нужно определить какой тип оплаты
                            if (retDict.ContainsKey(registryId))
                            {
                                // Combined has no case on purpose: once a registry mixes both
                                // kinds, later rows cannot change it. For example, amounts 0, 150,
                                // 0 give WithoutDeclaring, then Combined, then stay Combined.
                                switch (retDict[registryId])
                                {
                                    //был без объявленной ценности
                                    case EnumMailRegistryResult.WithoutDeclaring:
                                        // Only a positive amount switches the state; a negative
                                        // amount is treated like zero here.
                                        if (declaredAmount > 0)
                                        {
                                            //стал Combined = 2
                                            retDict[registryId] = EnumMailRegistryResult.Combined;
                                        }
                                        break;

                                        //был с объявленной ценностью > 0
                                    case EnumMailRegistryResult.DeclaringAmount:
                                        if (declaredAmount == 0)
                                        {
                                            //стал Combined = 2
                                            retDict[registryId] = EnumMailRegistryResult.Combined;
                                        }
                                        break;
                                }
                            }
                            else//иначе устанавливаем результирующий тип
                            {
                                // The first letter seen decides the starting state; the order of
                                // rows from the reader does not change the final result, since any
                                // mix ends in Combined.
                                if (declaredAmount > 0)
                                {
                                    retDict.Add(registryId, EnumMailRegistryResult.DeclaringAmount);
                                }
                                else
                                {
                                    retDict.Add(registryId, EnumMailRegistryResult.WithoutDeclaring);
                                }
                            }
                        }//while
                    }//using(IDataReader)
                }//using (IDbCommand)

                return retDict;
            }
            catch (Exception exc)
            {
                throw new BOException("Ошибка при получении списка исходящих", exc);
            }
        }

        /// <summary>
        /// Получить все реестры
        /// </summary>
        /// <param name="conn">Текущее соединение</param>
        /// <param name="updateTrans">Текущая транзакция</param>
        /// <returns>Типизированный DataSet, который содержит мейл-реестры</returns>
        private MailRegistryDS GetMailRegistries(IDbConnection conn,
            IDbTransaction updateTrans)
        {
            try
            {
                using (IDbCommand command = conn.CreateCommand())
                {
                    command.CommandText = "SELECT * FROM MailRegistry";
                    command.Transaction = updateTrans;

                    // GetAdapter is an extension on the connection; the adapter is not disposed
                    // here.
                    IDbDataAdapter adapter = conn.GetAdapter();
                    adapter.SelectCommand = command;
                    MailRegistryDS ds = new MailRegistryDS();
                    // Maps the adapter's default "Table" result to the typed MailRegistry table;
                    // without it Fill would create a separate "Table" and leave MailRegistry
                    // empty.
                    adapter.TableMappings.Add("Table", "MailRegistry");
                    adapter.Fill(ds);

                    return ds;
                }
            }
            catch (Exception exc)
            {
                throw new BOException("Ошибка при получении почтового реестра", exc);
            }
        }

        /// <summary>
        /// Заполняет мейл-реестры подходящим результатом по словарю dicRegistry
        /// </summary>
        /// <param name="conn">Текущие соединение</param>
        /// <param name="updateTrans">Текущая транзакция</param>
        /// <param name="mailRegistryDS">мейл-реестры</param>
        /// <param name="dicRegistry">Словарь "Id реестра" - "результат"</param>
        private void SetTypePayment(IDbConnection conn,
            IDbTransaction updateTrans,
            MailRegistryDS mailRegistryDS,
            Dictionary<Guid, EnumMailRegistryResult> dicRegistry)
        {
            // Rows are only changed in memory here; nothing reaches the database until
            // UpdateRegistry runs after the loop.
            foreach (MailRegistryDS.MailRegistryRow row in mailRegistryDS.MailRegistry)
            {
                //если реестр присутствует среди передаваемых исходящих
                if (dicRegistry.ContainsKey(row.registry_id))
                {
                    //тип оплаты при этом не определен
                    if (row.Istype_paymentNull())
                    {
                        //принудительно определяем тип оплаты
                        switch (dicRegistry[row.registry_id])
                        {
                                //значит это письмо с объявленной ценностью
                            case EnumMailRegistryResult.DeclaringAmount:
                            case EnumMailRegistryResult.Combined:
                                // Registries where any letter has a declared value are set to
                                // cashless payment.
                                row.type_payment = CASHLESS;
                                break;

                                //значит это письмо без объявленной ценности
                            case EnumMailRegistryResult.WithoutDeclaring:
                                // Registries where no letter has a declared value are set to
                                // franking.
                                row.type_payment = FRANKING;
                                break;
                        }
                    }
                    else//если тип оплаты определен, то
                    {
                        //при необходимости учитывая найденный
                        if (row.type_payment == CASHLESS && 
                            dicRegistry[row.registry_id] == EnumMailRegistryResult.WithoutDeclaring)
                        {
                            // An existing value is only ever downgraded from cashless to franking;
                            // franking or any other stored value is never upgraded.
                            row.type_payment = FRANKING;
                        }
                    }
                }
                else
                {
                    //тип оплаты при этом не определен
                    if (row.Istype_paymentNull())
                    {
                        //определяем тип оплаты
                        row.type_payment = FRANKING;
                    }
                }
            }

            //обновляем реестры
            UpdateRegistry(conn, updateTrans, mailRegistryDS);
        }

        /// <summary>
        /// Обновить записи почтового реестра в БД
        /// </summary>
        /// <param name="conn">Текущее соединение</param>
        /// <param name="updateTrans">Текущая транзация</param>
        /// <param name="mailRegistryDS">Типизированный DataSet, который содержит измененные записи мейл-реестра</param>
        private void UpdateRegistry(IDbConnection conn,
            IDbTransaction updateTrans,
            MailRegistryDS mailRegistryDS)
        {
            // Any exception is wrapped in a BOException, so Update wraps it once more.
            try
            {
                const string commandString = "UPDATE MailRegistry SET type_payment = " +
                                             "@type_payment WHERE registry_id = @registry_id";
                using (IDbCommand command = conn.CreateCommand())
                {
                    command.CommandText = commandString;
                    command.Transaction = updateTrans;

                    // Parameters are bound to source columns, so the adapter fills them from each
                    // changed row in turn.
                    command.AddParameterWithoutValue("@type_payment", DbType.String,
                                                     20, "type_payment");
                    command.AddParameterWithoutValue("@registry_id", DbType.Guid, 0,
                                                     "registry_id");

                    IDbDataAdapter adapter = conn.GetAdapter();
                    adapter.UpdateCommand = command;
                    adapter.TableMappings.Add("Table", "MailRegistry");

                    // Only Modified rows are sent. Assigning a value equal to the current one may
                    // still mark a row Modified and rewrite it with the same value.
                    MailRegistryDS changes = 
                        (MailRegistryDS)mailRegistryDS.GetChanges(DataRowState.Modified);
                    // GetChanges returns null when nothing changed, so Update is skipped rather
                    // than called with null.
                    if (changes != null)
                    {
                        adapter.Update(changes);
                    }
                }
            }
            catch(Exception exc)
            {
                throw new BOException("Ошибка при редактировании записей почтового реестра", exc);
            }
        }

        #region EnumMailRegistryResult
        /// <summary>
        /// Перечисление для значений словаря 
        /// для мейл-реестров
        /// </summary>
        private enum EnumMailRegistryResult
        {
            WithoutDeclaring = 0, //без объявленной ценности
            DeclaringAmount = 1, //с объявленной ценностью
            Combined = 2 //и та и та
        }
        #endregion
    }
}
