using System;

namespace OBVEVO.Domain.CreditorMeetings.Agenda
{
    /// <summary>
    /// Информация по типу и его id материала для голосования
    /// </summary>
    public class Bulletin
    {
        /// <summary>
        /// Sets the type through the property, which stores it in bulletinType.
        /// </summary>
        public Bulletin(BulletinTypes type, Guid documentId, string name)
        {
            this.type = type;
            DocumentId = documentId;
            Name = name;
        }

        /// <summary>
        /// Тип протокола/бюллетеня
        /// </summary>
        private BulletinTypes bulletinType;
        /// <summary>
        /// The lowercase property name is what the serializer writes, since no JsonProperty renames
        /// it.
        /// </summary>
        public BulletinTypes type 
        {
            get { return bulletinType; }
            set { bulletinType = value; }
        }
        /// <summary>
        /// id документа
        /// </summary>
        public Guid DocumentId { get; set; }
        /// <summary>
        /// Наименование документа
        /// </summary>
        public string Name { get; set; }
    }
}
