namespace OBVEVO.Domain.PacketRequest
{

    /// <summary>
    /// ФИО должностного лица
    /// </summary>
    public class ControlPersonInfo
    {
    }
}
