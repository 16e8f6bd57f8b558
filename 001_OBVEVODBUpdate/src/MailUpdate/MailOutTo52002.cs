using System;
using System.Data;
using System.Linq;
using log4net;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using OBVEVO.Data;
using OBVEVO.Domain.PacketRequest;

namespace OBVEVO.DBUpdate.MailUpdate
{
    /// <summary>
    /// Update step to 5.200.2 of the outgoing requests (MailOut.personList_json): the persons a
    /// request is about are written with their type names ($type, MailOutCreator), which are read
    /// back into the person classes of OBVEVO.Domain.PacketRequest. A type name that no longer
    /// names such a class is pointed at the class of the same name (PersonInfo, SpouseInfo,
    /// RelativeInfo …) in the current assembly; names of other classes are left as they are.
    /// </summary>
    public static class MailOutTo52002
    {
        private static readonly ILog log = LogManager.GetLogger(typeof(MailOutTo52002));

        public static void UpdatePersonListJson(Version version, IDbConnection connection, IDbTransaction transaction)
        {
            if (!(version.Major == 5 && version.Minor == 200 && version.Build == 2))
                return;
            log.InfoFormat("Start update mail out person lists {0}", "5.200.1 -- 5.200.2");
            try
            {
                DataTable mails = StepCommands.Select(connection, transaction,
                    "SELECT mail_id, personList_json FROM MailOut WHERE personList_json LIKE @type", "@type", "%$type%");
                foreach (DataRow mail in mails.Rows)
                {
                    JToken persons = JToken.Parse(mail["personList_json"].ToString());
                    bool changed = false;
                    foreach (JValue type in persons.SelectTokens("..$type").OfType<JValue>().ToList())
                    {
                        string current = CurrentTypeName((string)type.Value);
                        if (current != null && current != (string)type.Value)
                        {
                            type.Value = current;
                            changed = true;
                        }
                    }
                    if (changed)
                        StepCommands.Execute(connection, transaction, "UPDATE MailOut SET personList_json = @json WHERE mail_id = @mail_id",
                            "@json", persons.ToString(Formatting.None), "@mail_id", mail["mail_id"]);
                }
            }
            catch (Exception ex)
            {
                throw new BOException("Произошла ошибка при обновлении списков лиц исходящих запросов", ex);
            }
        }

        /// <summary>The type name of the person class the stored name stands for, or null when it names none.</summary>
        private static string CurrentTypeName(string storedName)
        {
            if (string.IsNullOrEmpty(storedName) || Type.GetType(storedName) != null)
                return null;
            string fullName = storedName.Split(',')[0].Trim();
            string name = fullName.Substring(fullName.LastIndexOf('.') + 1);
            Type type = typeof(PersonInfo).Assembly.GetTypes().FirstOrDefault(t =>
                t.Name == name && t.Namespace == typeof(PersonInfo).Namespace && typeof(PersonInfo).IsAssignableFrom(t));
            return type == null ? null : type.FullName + ", " + type.Assembly.GetName().Name;
        }
    }
}
