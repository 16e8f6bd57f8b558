using System.Text.RegularExpressions;

namespace GALRIRIX.Economic.Subjects.Import
{
  public class PasportParser
  {
    public static Match Series(string txt)
    {
      // Returns the first run of four digits anywhere in the text, which may be written as
      // two two-digit groups separated by a space.
      return Regex.Match(txt, @"(\d{2} ?\d{2})");
    }

    public static Match Number(string txt)
    {
      return Regex.Match(txt, @"(\d{6})(?!\d)");
    }

    public static Match WhoIssued(string txt)
    {
      return Regex.Match(txt, @"(выдан.*)", RegexOptions.IgnoreCase);
    }
  }
}
