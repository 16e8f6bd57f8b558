/*
 * Shapes photo results for ajax replies: a file name with Base64 text, and a page with its total
 * before paging.
 */
namespace valvinia.mod.alravio
{
    public class LotPhotoDto
    {
        public string fileName { get; set; }
        public string content { get; set; }
    }

    public class LotPhotosPageDto
    {
        public LotPhotoDto[] photos { get; set; }
        public int total { get; set; }
    }
}
