/*
 * Order record that adds many contact and text fields to the entity base, most as plain backing
 * fields. Several pairs use one field under two names: Phone reads what CustomerName writes,
 * ShipPostCode what Remarks writes, GetSummary what SetNote writes, IsPaid what IsFlagged writes
 * and OrderDate what Deadline writes. Profile and Alias are created on first read. The
 * three-argument constructor fills email, phone and fax but passes no provider, so the base
 * OnDispose leaves such an order in no group.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using App.Adapters2;
using App.Forms3;
using App.Import2;
using App.Access;
using App.Core2;
using App.Binding;
using App.Controls;
using App.Calendar.Services;

namespace AddressSheets
{
  public class Order : EntityBase, IListItem, IReportable2, App.Import2.ITypeProvider, INameHolder, IPayloadSource, App.Core2.y, IItemVisitor, IContactDetails, IListProvider, IEntityLabel, ITextFields, IBlockItem, IMeetingInfo, ILabeledValue, IAnnotation, IProfileSource, IAliasSource, IFlagHolder2, IValueBox
  {
    ItemDetails profile;
    IRecipientContact alias;
    /// <summary>
    /// Starts as a boxed Guid.Empty rather than null, so Value is non-null until something stores
    /// null.
    /// </summary>
    object itemValue = Guid.Empty;
    string email;
    string phone;
    string fax;
    string header;
    string footer;
    string subtitle;
    string remarks;
    string notes;
    string summary;
    string comment;
    string label;
    string caption;
    bool paid;
    /// <summary>
    /// GetProcessedCount returns this live list, so callers that add to it change this order.
    /// </summary>
    IList entries = new ArrayList();
    /// <summary>
    /// Starts with a value, so OrderDate.HasValue is true on a new order until Deadline stores
    /// null.
    /// </summary>
    DateTime? orderDate = new DateTime?(DateTime.MinValue);

    public object Value
    {
      get
      {
        return this.itemValue;
      }
      set
      {
        this.itemValue = value;
      }
    }

    public string Email
    {
      get
      {
        return this.email;
      }
      set
      {
        this.email = value;
      }
    }

    public string Phone
    {
      get
      {
        return this.phone;
      }
    }

    public string CustomerName
    {
      set
      {
        this.phone = value;
      }
    }

    public string Fax
    {
      get
      {
        return this.fax;
      }
      set
      {
        this.fax = value;
      }
    }

    public string Header
    {
      get
      {
        return this.header;
      }
      set
      {
        this.header = value;
      }
    }

    public string Footer
    {
      get
      {
        return this.footer;
      }
      set
      {
        this.footer = value;
      }
    }

    public string Subtitle
    {
      get
      {
        return this.subtitle;
      }
      set
      {
        this.subtitle = value;
      }
    }

    public string ShipPostCode
    {
      get
      {
        return this.remarks;
      }
    }

    public string Remarks
    {
      set
      {
        this.remarks = value;
      }
    }

    public string Notes
    {
      get
      {
        return this.notes;
      }
      set
      {
        this.notes = value;
      }
    }

    public string GetSummary()
    {
      return this.summary;
    }

    public void SetNote(string value)
    {
      this.summary = value;
    }

    public string Comment
    {
      get
      {
        return this.comment;
      }
      set
      {
        this.comment = value;
      }
    }

    public string GetLabel()
    {
      return this.label;
    }

    public void SetLabel(string value)
    {
      this.label = value;
    }

    public string Caption
    {
      get
      {
        return this.caption;
      }
      set
      {
        this.caption = value;
      }
    }

    public bool IsPaid
    {
      get
      {
        return this.paid;
      }
    }

    public bool IsFlagged
    {
      set
      {
        this.paid = value;
      }
    }

    public IList GetProcessedCount()
    {
      return this.entries;
    }

    public IPersonRecord Profile
    {
      get
      {
        if (this.profile == null)
          this.profile = new ItemDetails();
        return this.profile;
      }
    }

    /// <summary>
    /// Built as a ShippingInfo on first read, so the alias also carries LinkRecord's email, phone
    /// and fax.
    /// </summary>
    public IRecipientContact Alias
    {
      get
      {
        if (this.alias == null)
          this.alias = new ShippingInfo();
        return this.alias;
      }
    }

    public DateTime? OrderDate
    {
      get
      {
        return this.orderDate;
      }
    }

    public DateTime? Deadline
    {
      set
      {
        this.orderDate = value;
      }
    }

    public Order()
    {
    }

    /// <summary>
    /// customerName lands in the phone field through the CustomerName setter and is read back
    /// through Phone.
    /// </summary>
    public Order(string email, string customerName, string fax)
      : base()
    {
      this.Email = email;
      this.CustomerName = customerName;
      this.Fax = fax;
    }

    /// <summary>
    /// Reports typeof(Order) for every instance, including instances of subclasses, because the
    /// type is fixed here instead of being taken from GetType().
    /// </summary>
    public override Type GetErrorCount()
    {
      return typeof (Order);
    }
  }
}
