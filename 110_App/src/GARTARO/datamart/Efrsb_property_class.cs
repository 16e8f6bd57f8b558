/*
 * A code and name pair whose Clone copies both fields into a new instance.
 */
namespace gartaro.datamart
{
  public class Efrsb_property_class
  {
    public string code;
    public string name;

    public Efrsb_property_class Clone()
    {
      return new Efrsb_property_class { code = code, name = name };
    }
  }
}
