/*
 * Describes a diagram image: its data and name as strings and its width and height as integers,
 * with no checks on any value.
 */
namespace OBVEVO.Domain.FA.PhysBanruptcyDoc
{
    public class DiagramImage
    {
        public string Data { get => _Data; set => _Data = value; }
        public string Name { get => _Name; set => _Name = value; }
        public int Width { get => _Width; set => _Width = value; }
        public int Height { get => _Height; set => _Height = value; }

        private string _Data;
        private string _Name;
        private int _Width;
        private int _Height;
    }
}
