namespace OBVEVO.Domain.FA.PhysBanruptcyDoc
{
    /// <summary>
    ///     Пользовательская группа.
    /// </summary>
    public class UserGroup
    {
        /// <summary>
        ///     Присвоение значений.
        /// </summary>
        public UserGroup(string groupId, string name)
        {
            // Both values are stored as passed; null is accepted for either one.
            GroupID = groupId;
            Name = name;
        }

        /// <summary>
        ///     ИД.
        /// </summary>
        public string GroupID { get; set; }
        
        /// <summary>
        ///     Название.
        /// </summary>
        public string Name { get; set; }
    }
}
