/*
 * Truncates text to a maximum length and records the name of each field it cuts in a list it
 * creates when needed. LengthFieldsChecker adds a factory and a Check method that takes that same
 * list by reference.
 */
using System.Collections.Generic;
using System.Collections;
using GALRIRIX.Economic.Objects.Massa;
using GALRIRIX.Economic.Objects.AccountTransactions;

namespace GALRIRIX.Economic.Objects
{
  public class FieldChecker_base
  {
    /// <summary>
    /// Null text becomes an empty string, and text no longer than MaxLength comes back unchanged.
    /// Longer text keeps only its first MaxLength characters: "abcdef" with MaxLength 4 gives
    /// "abcd". In that case name is added to cut_fields, which is created here if it is null; that
    /// is why it is passed by ref.
    /// </summary>
    protected static string FixLengthField(string text, string name, int MaxLength, ref ArrayList cut_fields)
    {
      if (text == null)
        return string.Empty;

      if (text.Length <= MaxLength)
        return text;
      else
      {
        if (cut_fields == null)
        {
          cut_fields = new ArrayList();
        }
        cut_fields.Add(name);
        return text.Remove(MaxLength, text.Length - MaxLength);
      }
    }
  }

  public class LengthFieldsChecker : FieldChecker_base
  {

    public LengthFieldsChecker() { }
    public static LengthFieldsChecker CreateForPePro()
    {
      return new LengthFieldsChecker();
    }

    public void Check(IObject em, ref ArrayList cut_fields)
    {
    }
  }
}
