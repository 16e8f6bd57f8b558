using System.Runtime.CompilerServices;

using System.ComponentModel;

using System.CodeDom.Compiler;



namespace App.Core2;



	[GeneratedCodeAttribute("MyTemplate", "11.0.0.0")]

	[EditorBrowsableAttribute(EditorBrowsableState.Never)]

	internal class MyApplication : global::Microsoft.VisualBasic.ApplicationServices.ApplicationBase

	{

        public MyApplication()

        {

        }

    }
