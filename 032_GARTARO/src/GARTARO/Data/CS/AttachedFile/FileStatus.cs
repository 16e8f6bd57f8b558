using System.ComponentModel;

namespace GARTARO.Data.CS.AttachedFile
{
    // Статусы файлов
    public enum FileStatus
    {
        // Нет изменений
        [Description("NotChange")] NotChange,
        // Создан
        [Description("Create")] Create,
        // Удален
        [Description("Delete")] Delete,
    }
}
