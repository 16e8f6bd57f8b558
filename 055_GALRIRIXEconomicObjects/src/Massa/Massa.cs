/*
 * Abstract base for the Massa record kinds, adding Number and Name to ObjectItem. Type reports
 * Massa here, and each concrete subclass overrides it with its own type so the importer can tell
 * the kinds apart.
 */
using System;
using OBVEVO.Common.CS;
using System.Windows.Forms;
using GALRIRIX.Economic.Objects;
using OBVEVO.Common.CS.BLL;
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Objects.Mock;

namespace GALRIRIX.Economic.Objects.Massa
{
  public abstract class Massa: ObjectItem,
    IMassa
  {
    int number;
    string name;
    public override Type Type
    {
      get { return typeof(Massa); }
    }
    public int Number
    {
      get { return number; }
      set { number = value; }
    }
    public string Name
    {
      get { return name; }
      set { name = value; }
    }
  }
}
