
namespace OBVEVO.Domain.PacketRequest
{
    /// <summary>
    /// Объект для хранения сведений, о наличии супругов и детей у владельца.
    /// Выступает в качестве промежуточного объекта для обогащения OwnerInfo супп. и дет. данными.
    /// Основной объект - OwnerInfo.cs
    /// </summary>
    public class AboutWhoRequest
    {
        /// <summary>
        /// наличие должника
        /// </summary>
        public bool HasDebtor = false;
        /// <summary>
        /// флаг (Признак) наличия супруга - плюс супруг от одного до двух ЕСТЬ отде. запрос.
        /// </summary>
        public bool HasSpouse = false;
        /// <summary>
        /// сущ. супруг
        /// </summary>
        public bool HasCurrentSpouse = false;
        /// <summary>
        /// были ли расст. браки
        /// </summary>
        public bool HasExSpouse = false;
        /// <summary>
        /// было ли более одного расст. брака
        /// </summary>
        public bool HasMoreThenOneExSpouse = false;
        /// <summary>
        /// было ли много браков
        /// </summary>
        public bool HasManySpouses = false;
        /// <summary>
        /// первый из найденных супругов
        /// </summary>
        public SpouseInfo FirstSpouse = null;
        /// <summary>
        /// наличие детей (от одного и более) ЕСТЬ отд. запрос.
        /// </summary>
        public bool HasChild = false;
        /// <summary>
        /// если детей более 1го
        /// </summary>
        public bool MoreThenOneChild = false;
    }
}
