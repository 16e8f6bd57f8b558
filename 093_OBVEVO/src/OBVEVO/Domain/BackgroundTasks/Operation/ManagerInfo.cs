/*
 * Turns query rows into manager records. GetItems advances the reader row by row and hands each
 * current row to ParseItem, which fills a ManagerInfo by matching column names, so the reader's
 * column names decide which properties are set.
 */
using System;
using System.Collections.Generic;
using System.Data;

namespace OBVEVO.Domain.BackgroundTasks.Operation
{
    /// <summary>
    /// Информация об арбитражном управляющем.
    /// </summary>
    public class ManagerInfo
    {
        /// <summary>
        /// Идентификатор АУ.
        /// </summary>
        public Guid ManagerId { get; set; }

        /// <summary>
        /// ФИО.
        /// </summary>
        public string ShortName { get; set; }

        /// <summary>
        /// Получает все элементы в формате списка.
        /// </summary>
        /// <param name="reader"></param>
        /// <returns></returns>
        public static List<ManagerInfo> GetItems(IDataReader reader)
        {
            List<ManagerInfo> list = new List<ManagerInfo>();
            // Loops until Read returns false, so a result with no rows yields an empty list.
            while (reader.Read())
            {
                list.AddRange(new[] { ParseItem(reader) });
            }
            return list;
        }

        /// <summary>
        /// Получает конкретный элемент.
        /// </summary>
        /// <param name="reader"></param>
        /// <returns></returns>
        public static ManagerInfo ParseItem(IDataReader reader)
        {
            ManagerInfo item = new ManagerInfo();
            for (int i = 0; i < reader.FieldCount; i++)
            {
                // A NULL column is skipped, leaving the default: Guid.Empty for ManagerId, null
                // for ShortName.
                if (reader.IsDBNull(i))
                {
                    continue;
                }

                // Column names are compared exactly and case-sensitively, and any other columns
                // are ignored.
                switch (reader.GetName(i))
                {
                    case "manager_id":
                        item.ManagerId = reader.GetGuid(i);
                        break;
                    case "shortname":
                        item.ShortName = reader.GetString(i);
                        break;
                }
            }

            return item;
        }
    }
}
