/*
 * Holds an image's data as a string, its name, and an integer width and height.
 */
namespace OBVEVO.Domain.FA.PhysBanruptcyDoc
{
    public class DiagramImage
    {
        public string Data { get; set; }
        public string Name { get; set; }
        public int Width { get; set; }
        public int Height { get; set; }
    }
}
