/*
 * A named request argument whose value can be changed after creation. WebNewsInfo updates values
 * in place and omits any argument whose value is the empty string.
 */
namespace OBVEVO.SharpUtils.WebNews
   {
   public class WebNewsArgumentInfo
      {
      private string _Name;

      private string _Value;

      public WebNewsArgumentInfo(string name, string valuel)
         {
         Name = name;
         Value = valuel;
         }

      public string Name
         {
         get
            {
            return _Name;
            }
         set
            {
            _Name = value;
            }
         }

      public string Value
         {
         get
            {
            return _Value;
            }
         set
            {
            _Value = value;
            }
         }
      }
   }
