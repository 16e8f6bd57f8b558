/*
 * Base for entities that hold parts created on first use and two growable link lists. The
 * schedule, Source and SecondaryChild are built on first read, so their getters return null only
 * after a setter stores null. The one ScheduleEntry is shared by Current and Settings. Each Lookup
 * overload creates a link bound to this entity, appends it to items or links and returns it, and
 * Children and ReadLastSequence hand those lists out live. Several read-only properties pair with
 * write-only ones over one field. OnDispose detaches the entity from the group it was built with.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using App.Forms3;
using App.Controls;
using App.Resources;
using App.Formats;
using App.Items;
using App.Import2;
using App.Access;
using App.Core2;
using App.Binding;
using App.Calendar.Refresh;
using App.Calendar.Services;

namespace AddressSheets
{
  public abstract class EntityBase : SlotHolder, IReportable2, App.Import2.ITypeProvider, INameHolder, IPayloadSource, App.Core2.y, IItemVisitor, ISettingsNode, IItemList, IWorkspace, IMarkable, IFlagHolder, IEntityLink, ITitleHolder
  {
    IItemProvider provider;
    string name = StringTable.ao();
    string reference = StringTable.ao();
    string marker = StringTable.ao();
    bool enabled;
    string title;
    ScheduleEntry schedule;
    internal ArrayList items = new ArrayList();
    internal IRecordView status;
    internal ArrayList links = new ArrayList();
    IKeyedValue source;
    IKeyedValue secondaryChild;

    public EntityBase()
    {
    }

    public EntityBase(IItemProvider provider)
    {
      this.provider = provider;
    }

    /// <summary>
    /// Creates the shared ScheduleEntry on first use. Current and Settings both go through here, so
    /// a change made through one is seen through the other.
    /// </summary>
    private ScheduleEntry EnsureSchedule()
    {
      if (this.schedule == null)
        this.schedule = new ScheduleEntry();
      return this.schedule;
    }

    public IDateRecord Current
    {
      get
      {
        return this.EnsureSchedule();
      }
    }

    public ITimestamps Settings
    {
      get
      {
        return this.EnsureSchedule();
      }
    }

    public string Name3
    {
      get
      {
        return this.name;
      }
    }

    public string Name4
    {
      set
      {
        this.name = value;
      }
    }

    public string GetReference()
    {
      return this.reference;
    }

    public void SetReference(string value)
    {
      this.reference = value;
    }

    public string Description
    {
      get
      {
        return this.marker;
      }
    }

    public string Marker
    {
      set
      {
        this.marker = value;
      }
    }

    public bool IsActive
    {
      get
      {
        return this.enabled;
      }
    }

    public bool Enabled
    {
      set
      {
        this.enabled = value;
      }
    }

    public string Reference
    {
      get
      {
        return this.title;
      }
    }

    public string Title
    {
      set
      {
        this.title = value;
      }
    }

    public virtual void Accept(INode node)
    {
    }

    /// <summary>
    /// Only an entity built with a provider that is an ItemGroup is removed from that group's
    /// entries. The parameterless constructor leaves provider null, so such an entity returns here
    /// without effect.
    /// </summary>
    public virtual void OnDispose(INode node)
    {
      ItemGroup group = this.provider as ItemGroup;
      if (group == null)
        return;
      group.GetEntries().Remove(this);
    }

    /// <summary>
    /// Each call appends a new ParentLink, even for the same details, so calling twice leaves two
    /// entries in Children.
    /// </summary>
    public IRecordView Lookup(IDetailsProvider details)
    {
      ParentLink link = new ParentLink(this);
      link.Sheet = details;
      this.items.Add(link);
      return link;
    }

    public IRecordView Current2
    {
      get
      {
        return this.status;
      }
    }

    /// <summary>
    /// Explicit setter reached only through an ISettingsNode reference; the value is read back
    /// through Current2.
    /// </summary>
    IRecordView ISettingsNode.Current
    {
      set
      {
        this.status = value;
      }
    }

    public IList Children
    {
      get
      {
        return this.items;
      }
    }

    public IList ReadLastSequence()
    {
      return this.links;
    }

    /// <summary>
    /// Works like the other Lookup, but the new ListItem goes into links, which ReadLastSequence
    /// returns.
    /// </summary>
    public IJobState Lookup(App.Controls.A state)
    {
      ListItem item = new ListItem(this);
      item.Status = state;
      this.links.Add(item);
      return item;
    }

    public IKeyedValue Source
    {
      get
      {
        if (this.source == null)
          this.source = new Preferences();
        return this.source;
      }
    }

    /// <summary>
    /// Writes the same field that Source reads, so storing null makes the next Source read create a
    /// fresh Preferences.
    /// </summary>
    public IKeyedValue PrimaryChild
    {
      set
      {
        this.source = value;
      }
    }

    public IKeyedValue SecondaryChild
    {
      get
      {
        if (this.secondaryChild == null)
          this.secondaryChild = new Preferences();
        return this.secondaryChild;
      }
      set
      {
        this.secondaryChild = value;
      }
    }

    public abstract Type GetErrorCount();
  }
}
