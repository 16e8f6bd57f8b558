/*
 * Keeps subjects whose list name begins with the given text, ignoring case.
 */
using OBVEVO.Common.CS;
using OBVEVO.Common.CS.Lists;

namespace GALRIRIX.Economic.Subjects.Mock
{
 /// <summary>
 /// Summary description for FilterByName.
 /// </summary>
 public class FilterByName : OBVEVO.Common.CS.Lists.IObjectFilter
 {
  private string txt;
  public FilterByName(string txt)
  {
   // Upper-cased once here. Each test upper-cases only the subject name and checks the prefix, so
   // "ива" matches "Иванов".
   this.txt = txt.ToUpper();
  }

  public bool IsOkFor(object o)
  {
   return SubjectUtil.NameForList((ISubject)o).ToUpper().StartsWith(txt);
  }
 }
}
