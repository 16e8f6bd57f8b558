using System.Windows.Forms;


namespace GALRIRIX.PrintEnvelope.CustomBlank
{	
}
