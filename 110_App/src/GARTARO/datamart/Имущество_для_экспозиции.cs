using System.Collections.Generic;

namespace gartaro.datamart
{
    /// <summary>
    /// A batch to send: items to upload plus the IDs of items to delete from the site.
    /// </summary>
    public class Имущество_для_экспозиции
    {
        public List<ОбъектКМ_для_экспозиции> ОбъектыКМ = new List<ОбъектКМ_для_экспозиции>();
        public List<string> ID_Object_ОбъектовКМ_для_удаления = new List<string>();

        public void Clear()
        {
            ОбъектыКМ.Clear();
            ID_Object_ОбъектовКМ_для_удаления.Clear();
        }

        /// <summary>
        /// True only when there is nothing to upload and nothing to delete.
        /// </summary>
        public bool IsEmpty()
        {
            return ОбъектыКМ.Count == 0 && ID_Object_ОбъектовКМ_для_удаления.Count == 0;
        }
    }
}
