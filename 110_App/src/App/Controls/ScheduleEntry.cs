/*
 * Dated record with a title, note, tag and code. It serves both IDateRecord and ITimestamps, so
 * EntityBase can hand one instance out through both interfaces.
 */
using System;
using App.Binding;
using App.Resources;

namespace App.Controls
{
  public class ScheduleEntry : IDateRecord, ITimestamps
  {
    /// <summary>
    /// Date and CreatedAt start at DateTime.MinValue, not the current time, and the text fields
    /// start at the value StringTable.ao() returns.
    /// </summary>
    DateTime date = DateTime.MinValue;
    string title = StringTable.ao();
    string note = StringTable.ao();
    string tag = StringTable.ao();
    DateTime createdAt = DateTime.MinValue;
    string code = StringTable.ao();

    public DateTime Date
    {
      get
      {
        return this.date;
      }
      set
      {
        this.date = value;
      }
    }

    public string Title
    {
      get
      {
        return this.title;
      }
      set
      {
        this.title = value;
      }
    }

    public string Note
    {
      get
      {
        return this.note;
      }
      set
      {
        this.note = value;
      }
    }

    public string Tag
    {
      get
      {
        return this.tag;
      }
      set
      {
        this.tag = value;
      }
    }

    public DateTime CreatedAt
    {
      get
      {
        return this.createdAt;
      }
      set
      {
        this.createdAt = value;
      }
    }

    public string Code
    {
      get
      {
        return this.code;
      }
      set
      {
        this.code = value;
      }
    }
  }
}
