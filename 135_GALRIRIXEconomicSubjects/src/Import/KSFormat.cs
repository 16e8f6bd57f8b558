/*
 * Stores the cell as KS in the bank info of a legal person's first bank account, creating the
 * account and its bank when missing. Text with an uppercase E that parses as a double is first
 * rewritten as a whole-number string. Example: "1.5E+3" becomes "1500".
 */
using System;
using System.Globalization;
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Subjects.Mock;

namespace GALRIRIX.Economic.Subjects.Import
{
  public class KSFormat : ICellParser
  {
    public static KSFormat Instance = new KSFormat();

    public string Name
    {
      get { return "К/C"; }
      set { }
    }

    public string Type
    {
      get { return "LegalPerson"; }
    }

    public char Id
    {
      get { return 'E'; }
    }

    public void ParseToItem(string txt, IEconomicItem em)
    {
      if (txt != "")
      {
        // Natural persons are skipped; any other item is cast to LegalPerson and throws if it is
        // not one.
        if (em.Type == typeof (NaturalPerson)) return;
        // With no accounts, a new one is built for this subject and added. Otherwise only the
        // first account is updated.
        if (((LegalPerson) em).BankAccounts.Count == 0)
        {
          BankAccount ba = new BankAccount((ISubject) em);
          // Bank may be null on a fresh account, so one is created before BankInfo is reached.
          if (ba.Bank == null) ba.Bank = new Bank();
          ba.Bank.BankInfo.KS = ConvertToNumber(txt);
          ((LegalPerson) em).BankAccounts.Add(ba);
        }
        else
        {
          if (((IBankAccount) ((LegalPerson) em).BankAccounts[0]).Bank == null) ((IBankAccount)((LegalPerson)em).BankAccounts[0]).Bank = new Bank();
          ((IBankAccount) ((LegalPerson) em).BankAccounts[0]).Bank.BankInfo.KS = ConvertToNumber(txt);
        }
      }
    }

    private string ConvertToNumber(string s)
    {
      // Text without "E", or that does not parse, comes back unchanged, and so does text whose
      // rewrite throws.
      if (IsNumberWithE(s))
      {
        try
        {
          return ParseNumberWithE(s);
        }
        catch (ArgumentException)
        {
          return s;
        }
      }
      return s;
    }

    private bool TryParseDouble(string s)
    {
      double dsl;
      // NumberStyles.Any with the invariant culture accepts exponents, signs, a dot decimal point
      // and commas as thousands separators.
      NumberStyles style = NumberStyles.Any;
      CultureInfo culture = CultureInfo.InvariantCulture;
      return Double.TryParse(s, style, culture, out dsl);
    }

    private bool IsNumberWithE(string s)
    {
      // Only an uppercase E is looked for, so "1.5e+3" is stored as typed.
      if (s.IndexOf("E") == -1) return false;
      return TryParseDouble(s);
    }

    private string ParseNumberWithE(string s)
    {
      // Commas become dots before this parse. Example: "1,5E+3" passes the check above and is
      // parsed here as 1.5E+3, giving "1500".
      string source = s.Replace(",", ".");
      double dsl;
      NumberStyles style = NumberStyles.Any;
      CultureInfo culture = CultureInfo.InvariantCulture;
      bool is1 = Double.TryParse(source, style, culture, out dsl);
      if (is1)
      {
        // The "0" format rounds away any fraction and prints no exponent.
        return dsl.ToString("0");
      }
      throw new ArgumentException(
        "Расчётный счёт не является числом с экспонентой");
    }
  }
}
