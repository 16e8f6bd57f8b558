using System.Runtime.CompilerServices;

using System.ComponentModel;

using System.CodeDom.Compiler;

using System.Diagnostics;



namespace AmaCore;





	[GeneratedCodeAttribute("MyTemplate", "11.0.0.0")]

	[EditorBrowsableAttribute(EditorBrowsableState.Never)]

	internal class MyComputer : global::Microsoft.VisualBasic.Devices.Computer

	{

		[DebuggerHidden()]

        [EditorBrowsableAttribute(EditorBrowsableState.Never)]

        public MyComputer() : base()
		{
		}
	}
