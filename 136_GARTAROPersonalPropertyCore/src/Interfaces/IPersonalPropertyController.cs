using System;
using System.Collections.Generic;
using OBVEVO.Domain.PersonalProperty;
using OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization;

namespace GARTARO.PersonalProperty.Core.Interfaces
{
    /// <summary>
    /// The personal property of a debtor-citizen as the program's forms, reports and document builders use it.
    /// </summary>
    public interface IPersonalPropertyController
    {
        PersonalPropertyItem AddNewItem(Guid manProcId, string personalPropertyItemJson);
        PersonalPropertyItem CreateImmovableObject(Guid manProcId, ImmovableItem immovableItemInfo);
        PersonalPropertyItem CreateMovableObject(Guid manProcId, MovableItem movableItemInfo);
        IList<PersonalPropertyItem> GetPersonalPropertyList(Guid manProcId);
        IList<PersonalPropertyItem> GetPersonalPropertyListByGroup(Guid manProcId, Guid groupId);
        bool UpdatePersonalPropertyItem(PersonalPropertyItem item, PersonalPropertyItem oldItem = null);
        bool DeletePersonalPropertyItem(PersonalPropertyItem item);
        PersonalPropertyGroup AddNewGroup(string newGroupTitle);
        IList<PersonalPropertyGroup> GetPersonalPropertyGroups();
    }
}
