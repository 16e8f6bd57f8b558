/*
 * Collects sync messages in an in-memory text buffer and raises EventAppendInLog for each line, so
 * a listener can show progress live. LogObject turns an ObjectSync into a line only for tables
 * found in the TableInfo list with WriteInLog set and a non-empty TitleOne. The line is a verb
 * form chosen by action, commit state and the table's Gender, then the object's title, then an
 * optional reason taken from the object's conflicts.
 */
namespace GALRIRIX.SyncData
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Text;
    
    public sealed class Logger
    {
        /// <summary>
        /// May be null, in which case LogObject writes nothing.
        /// </summary>
        private List<TableInfo> tableInfos;
        
        private StringBuilder logText = new StringBuilder();
        
        public Logger(List<TableInfo> list_table_info)
        {
            this.tableInfos = list_table_info;
        }
        
        public string Log
        {
            get
            {
                return this.logText.ToString();
            }
        }
        
        public event DelegateAppendInLog EventAppendInLog;
        
        /// <summary>
        /// Appends the text and a newline to the buffer before notifying subscribers; the event
        /// receives the text without the newline.
        /// </summary>
        internal void WriteLine(string text)
        {
            this.logText.AppendLine(text);
            if ((this.EventAppendInLog != null))
            {
                this.EventAppendInLog(text);
            }
        }
        
        internal void LogObject(ObjectSync syncObject)
        {
            if ((this.tableInfos == null))
            {
                return;
            }
            // Table names are matched ignoring case.
            TableInfo info = this.tableInfos.FirstOrDefault(table => (string.Compare(table.Name, syncObject.Table.TableName, true) == 0));
            if (((info == null) 
                        || ((info.WriteInLog == false) 
                        || string.IsNullOrEmpty(info.TitleOne))))
            {
                return;
            }
            string description = this.DescribeObject(info, syncObject);
            string reason = this.GetConflictReason(syncObject);
            StringBuilder line = new StringBuilder();
            line.Append(" - ");
            line.Append(description);
            if ((string.IsNullOrEmpty(reason) == false))
            {
                line.Append(", ");
                line.Append(reason);
            }
            this.WriteLine(line.ToString());
        }
        
        /// <summary>
        /// When info is null, as in the call from GetConflictReason, the TableInfo is looked up
        /// again by the object's own table name. Returns empty if the object or its info is
        /// missing; otherwise it returns the action and title separated by a space.
        /// </summary>
        private string DescribeObject(TableInfo info, ObjectSync syncObject)
        {
            if ((syncObject == null))
            {
                return string.Empty;
            }
            if ((info == null))
            {
                info = this.tableInfos.FirstOrDefault(table => (string.Compare(table.Name, syncObject.Table.TableName, true) == 0));
            }
            if ((info == null))
            {
                return string.Empty;
            }
            string action = this.GetActionText(info, syncObject);
            string title = (syncObject.Title ?? string.Empty);
            return string.Format("{0} {1}", action, title);
        }
        
        /// <summary>
        /// Checks insert, delete and update in turn, so if several flags are set the last one wins.
        /// A Gender other than the three handled values leaves the text empty, and the method then
        /// returns empty. An uncommitted object gets a negating prefix before the verb.
        /// </summary>
        private string GetActionText(TableInfo info, ObjectSync syncObject)
        {
            string text = string.Empty;
            if (syncObject.IsInsert)
            {
                if ((info.Gender == Gender.He))
                {
                    text = "добавлен";
                }
                else
                {
                    if ((info.Gender == Gender.She))
                    {
                        text = "добавлена";
                    }
                    else
                    {
                        if ((info.Gender == Gender.It))
                        {
                            text = "добавлено";
                        }
                    }
                }
            }
            if (syncObject.IsDelete)
            {
                if ((info.Gender == Gender.He))
                {
                    text = "удален";
                }
                else
                {
                    if ((info.Gender == Gender.She))
                    {
                        text = "удалена";
                    }
                    else
                    {
                        if ((info.Gender == Gender.It))
                        {
                            text = "удалено";
                        }
                    }
                }
            }
            if (syncObject.IsUpdate)
            {
                if ((info.Gender == Gender.He))
                {
                    text = "обновлен";
                }
                else
                {
                    if ((info.Gender == Gender.She))
                    {
                        text = "обновлена";
                    }
                    else
                    {
                        if ((info.Gender == Gender.It))
                        {
                            text = "обновлено";
                        }
                    }
                }
            }
            if (string.IsNullOrEmpty(text))
            {
                return string.Empty;
            }
            if ((syncObject.IsCommit == false))
            {
                text = text.Insert(0, "не ");
            }
            return text;
        }
        
        /// <summary>
        /// Returns the first reason that applies, in this order: any ConflictUpdate1;
        /// ConflictUpdate2 only when the object is not committed; ConflictInsert1 when its new
        /// object can be described; ConflictInsert2 only when the object is not committed.
        /// Otherwise it returns empty.
        /// </summary>
        private string GetConflictReason(ObjectSync syncObject)
        {
            if ((syncObject.Conflicts.Count(conflict => (conflict is ConflictUpdate1)) > 0))
            {
                return "так как в основной базе удален объект";
            }
            if (((syncObject.IsCommit == false) 
                        && (syncObject.Conflicts.Count(conflict => (conflict is ConflictUpdate2)) > 0)))
            {
                return "так как в основной базе обновился объект";
            }
            if ((syncObject.Conflicts.Count(conflict => (conflict is ConflictInsert1)) > 0))
            {
                ConflictInsert1 insertConflict = ((ConflictInsert1)(syncObject.Conflicts.First(conflict => (conflict is ConflictInsert1))));
                // Only the first ConflictInsert1 is described. Its new object may belong to
                // another table, so DescribeObject looks up its TableInfo itself.
                string description = this.DescribeObject(null, insertConflict.NewObject);
                if ((string.IsNullOrEmpty(description) == false))
                {
                    return string.Format("будет дополнительно {0} так как его нет в основной базе", description);
                }
            }
            if (((syncObject.IsCommit == false) 
                        && (syncObject.Conflicts.Count(conflict => (conflict is ConflictInsert2)) > 0)))
            {
                return "так как в основной базе уже есть такой объект";
            }
            return string.Empty;
        }
        
        /// <summary>
        /// Handler signature for EventAppendInLog; it receives one line exactly as it was written.
        /// </summary>
        public delegate void DelegateAppendInLog(string text);
    }
}
