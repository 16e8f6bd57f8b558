/*
 * Declares an empty class with no members beyond those inherited from object.
 */
using System.Xml.Serialization;
using System.Xml.Schema;
namespace App.Forms2
{
    public class ReportBase
    {
    }
}
