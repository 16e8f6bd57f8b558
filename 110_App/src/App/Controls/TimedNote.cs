/*
 * Caption plus an optional due date that starts null; DueDate reads what the write-only Deadline
 * setter stored.
 */
using System;
using System.Net.Mime;
using App.Binding;

namespace App.Controls
{
    public class TimedNote : IMeetingInfo 
    {
        string caption;
        DateTime? dueDate;

        public string Caption
        {
            get { return caption; }
            set { caption = value; }
        }


        public DateTime? DueDate
        {
            get { return dueDate; }
        }

        public DateTime? Deadline
        {
            set { dueDate = value; }
        }
    }
}
