/*
 * Pairs a value with display text; ToString returns the text, so list controls show the text.
 */
namespace GARTARO.Data.CS.FA.Helpers
{
    public class Readable<T>
    {
        internal Readable(T v,string t)
        {
            this.Value = v;
            this.text = t;
        }
        internal readonly T Value;
        internal readonly string text;
        public override string ToString() { return text; }
    }
}
