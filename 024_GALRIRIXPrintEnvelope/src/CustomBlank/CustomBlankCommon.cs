using System.Windows.Forms;
using System.Xml.Serialization;
using OBVEVO.Common.CS.DataMap; // Для атрибутов


namespace GALRIRIX.PrintEnvelope.CustomBlank
{
    /// <summary>
    /// Stored as a byte with fixed values 0 to 3.
    /// </summary>
    public enum FieldContentAlignment : byte
    {
		//!выравнивание по левому краю
        Left = 0, 
		//!выравнивание по правому краю
        Right = 1, 
		//!выравнивание по центру
        Center = 2,
		//!выравнивание текста, растянутого по строкам					
		Justify = 3
    }			
	
	/// <summary>
	/// Convert fills NormalLocation lines from old settings and disables all ExtraLocation lines.
	/// </summary>
	public interface IFieldLocation
	{		
		// так удобней 
		ITextLocation NormalLocation{get;set;}
		ITextLocation ExtraLocation{get;set;}
	}	
}
