using DocumentFormat.OpenXml;
using DocumentFormat.OpenXml.Wordprocessing;
using System.Linq;


namespace OBVEVO.Reports.CS.ReportLib.Model
{
    //параметр, относящийся к документу (например LORDATEC)
    public class DocumentParam
    {
        public const string PAU_PREFIX = "LORDATEC";

        public string FullParamName { get; set; }

        public OpenXmlElement Field { get; set; }

        public AttributeChain ParamAttributeChain { get; set; }

        public DocumentParam(FieldCode field)
        {
            Field = field;
            // The field code keeps only the dotted name, e.g. " MERGEFIELD LORDATEC.Org.Name \*
            // MERGEFORMAT " gives "LORDATEC.Org.Name".
            FullParamName = field.InnerText.Replace("MERGEFIELD", "").Replace("\\* MERGEFORMAT", "").Trim();
            ParamAttributeChain = new AttributeChain(FullParamName.Split('.').ToList());
        }

        public DocumentParam(SimpleField field)
        {
            Field = field;
            // A simple field's visible text is shown in guillemets, e.g. "«Org.Name»" gives
            // "Org.Name".
            FullParamName = field.InnerText.Replace("«", "").Replace("»", "").Trim();
            ParamAttributeChain = new AttributeChain(FullParamName.Split('.').ToList());
        }
    }

    public class AttributeChain
    {
        public string Name { get; set; }

        public AttributeChain Child { get; set; }

        /// <summary>
        /// The given list is consumed: each level removes its own name before passing the rest to
        /// the child.
        /// </summary>
        public AttributeChain(System.Collections.Generic.List<string> attrList)
        {
            // The "LORDATEC" prefix is dropped wherever it appears, so "LORDATEC.Org.Name" becomes the chain
            // Org, then Name.
            Name = attrList.FirstOrDefault(x => x == DocumentParam.PAU_PREFIX);

            if (Name != null)
                attrList.Remove(Name);

            Name = attrList.FirstOrDefault();
            // An empty list leaves Name null, and the null-remove call changes nothing.
            attrList.Remove(Name);

            if (attrList.Any())
            {
                Child = new AttributeChain(attrList);
            }
        }
    }
}
