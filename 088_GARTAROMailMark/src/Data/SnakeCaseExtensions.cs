using System.Text;

namespace GARTARO.MailMark.Data
{
    /// <summary>
    /// Column names from property names: "CodeNumber" becomes "code_number".
    /// </summary>
    internal static class SnakeCaseExtensions
    {
        public static string ToSnakeCase(this string name)
        {
            var sb = new StringBuilder(name.Length + 4);
            for (int i = 0; i < name.Length; i++)
            {
                if (char.IsUpper(name[i]) && i > 0)
                    sb.Append('_');
                sb.Append(char.ToLowerInvariant(name[i]));
            }
            return sb.ToString();
        }
    }
}
