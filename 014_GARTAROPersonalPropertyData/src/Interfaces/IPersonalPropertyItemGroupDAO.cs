using System;
using System.Collections.Generic;
using System.Data;
using OBVEVO.Domain.PersonalProperty;

namespace GARTARO.PersonalProperty.Data.Interfaces
{
    /// <summary>
    /// Groups of personal property (table ItemGroup, is_personal_property_group rows).
    /// </summary>
    public interface IPersonalPropertyItemGroupDAO
    {
        bool Create(PersonalPropertyGroup group, IDbTransaction tr);
        IList<PersonalPropertyGroup> GetAll();
        PersonalPropertyGroup GetById(Guid groupId);
        bool Update(PersonalPropertyGroup itemGroup, IDbTransaction tr);
    }
}
