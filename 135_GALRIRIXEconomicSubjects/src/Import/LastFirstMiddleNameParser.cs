/*
 * Splits a full-name cell into last, first and middle names with one regex and writes each
 * non-empty part to the natural person's name.
 */
using System.Text.RegularExpressions;
using System.Windows.Forms;
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Subjects.Mock;

namespace GALRIRIX.Economic.Subjects.Import
{
  /// <summary> Парсер полей "Фамилия Имя Отчество" </summary>
  public class LastFirstMiddleNameParser : ICellParser
  {
    public static ICellParser Instance = new LastFirstMiddleNameParser();

    public char Id
    {
      get { return 'T'; }
    }

    public string Name
    {
      get { return "Распознать: ФИО"; }
      set { }
    }

    public string Type
    {
      get { return "NaturalPerson"; }
    }

    public void ParseToItem(string txt, IEconomicItem em)
    {
      Match match;
      try
      {
        // The groups are the first word, then a word after whitespace, then a word after
        // whitespace or a dot. Example: "Иванов И.И." gives "Иванов", "И", "И". A two-word cell
        // does not match, and nothing is set.
        match = Regex.Match(txt, @"([^\s]+)\s+([^\s.][^\s.]*)(?:\s+|\.)([^\s.][^\s.]*)");
        string st;
        // After a failed match every group reports Success as false, so the item keeps its names.
        if (match.Groups[1].Success)
        {
          st = match.Groups[1].Value.Trim(',', ' ');
          if (st != "") ((INaturalPersonName)(INaturalPerson)em).LastName = st;
        }
        if (match.Groups[2].Success)
        {
          st = match.Groups[2].Value.Trim(',', ' ');
          if (st != "") ((INaturalPersonName)(INaturalPerson)em).FirstName = st;
        }
        if (match.Groups[3].Success)
        {
          st = match.Groups[3].Value.Trim(',', ' ');
          if (st != "") ((INaturalPersonName)(INaturalPerson)em).MiddleName = st;
        }
      }
      catch (System.ArgumentException)
      {
        // Regex throws ArgumentNullException, a subclass of ArgumentException, for null text, so a
        // null cell also ends at this message box.
        MessageBox.Show("Ошибка синтаксиса в регекспе!");
      }
    }
  }
}
