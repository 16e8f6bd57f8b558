/*
 * Appends a non-empty cell to the subject's Note instead of replacing it, so several note columns
 * accumulate.
 */
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Subjects.Mock;

namespace GALRIRIX.Economic.Subjects.Import
{
  /// <summary>Парсер поля "Примечания"</summary>
  public class NoteFormat : ICellParser
  {
    public static ICellParser Instance = new NoteFormat();

    public char Id
    {
      get
      {
        return 'n';
      }
    }

    public string Name
    {
      get
      {
        return "Примечания";
      }
      set
      {
      }
    }

    public string Type
    {
      get
      {
        return "Subject";
      }
    }

    public void ParseToItem(string txt, IEconomicItem em)
    {
      // An empty note takes the text as is. Otherwise the trimmed old note and the new text are
      // joined by a line holding "-". Example: "a" then "b" gives "a\r\n-\r\nb".
      if (txt != "")
      {
        ((INoteable)(ISubject)em).Note = ((INoteable)(ISubject)em).Note == "" ? txt : string.Format("{0}\r\n-\r\n{1}", ((INoteable)(ISubject) em).Note.Trim(), txt);
      }
    }
  }
}
