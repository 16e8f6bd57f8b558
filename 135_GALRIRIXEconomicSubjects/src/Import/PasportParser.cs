using System.Text.RegularExpressions;

namespace GALRIRIX.Economic.Subjects.Import
{
  public class PasportParser
  {
    public static Match Series(string txt)
    {
      // Returns the first run of four digits anywhere in the text, so in a longer number it
      // matches the leading four digits of the six-digit number.
      return Regex.Match(txt, @"(\d{4})");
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
