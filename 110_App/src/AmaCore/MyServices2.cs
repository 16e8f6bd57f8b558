using System;




using System.Runtime.CompilerServices;

using System.ComponentModel;

using System.CodeDom.Compiler;

using System.Diagnostics;

using Microsoft.VisualBasic;

using Microsoft.VisualBasic.CompilerServices;

	using Microsoft.VisualBasic.MyServices.Internal;

using System.Runtime.InteropServices;

using System.ComponentModel.Design;



namespace AmaCore;





	[GeneratedCodeAttribute("MyTemplate", "11.0.0.0")]
	[StandardModule]
	[HideModuleName()]
	internal sealed class MyServices2
	{
		private readonly static InstanceProvider<MyComputer> computerProvider = new InstanceProvider<MyComputer>();
		private readonly static InstanceProvider<global::App.Core2.MyApplication> applicationProvider = new InstanceProvider<global::App.Core2.MyApplication>();
		private readonly static InstanceProvider<global::Microsoft.VisualBasic.ApplicationServices.User> userProvider = new InstanceProvider<global::Microsoft.VisualBasic.ApplicationServices.User>();
		private readonly static InstanceProvider<MyWebServices> webServicesProvider = new InstanceProvider<MyWebServices>();

		[HelpKeyword("My.Computer")]
		internal static global::AmaCore.MyComputer Computer
		{
			[DebuggerHidden()]
			get
			{
				return computerProvider.Instance();
			}
		}

		[HelpKeyword("My.Application")]
		internal static global::App.Core2.MyApplication Application
		{
			[DebuggerHidden()]
			get
			{
				return applicationProvider.Instance();
			}
		}

		[HelpKeyword("My.User")]
		internal static global::Microsoft.VisualBasic.ApplicationServices.User User
		{
			[DebuggerHidden()]
			get
			{
				return userProvider.Instance();
			}
		}

		[HelpKeyword("My.WebServices")]
		internal static MyWebServices WebServices
		{
			[DebuggerHidden()]
			get
			{
				return webServicesProvider.Instance();
			}
		}

		[EditorBrowsableAttribute(EditorBrowsableState.Never)]

        [global::Microsoft.VisualBasic.MyGroupCollectionAttribute("System.Web.Services.Protocols.SoapHttpClientProtocol", "Create__Instance__", "Dispose__Instance__", "")]

        internal sealed class MyWebServices

		{
			[EditorBrowsableAttribute(EditorBrowsableState.Never)]
			[DebuggerHidden()]
			public override bool Equals(object other)

			{
				return base.Equals(RuntimeHelpers.GetObjectValue(other));
			}


			[EditorBrowsableAttribute(EditorBrowsableState.Never)]
			[DebuggerHidden()]
			public override int GetHashCode()
			{
				return base.GetHashCode();
			}
			[EditorBrowsableAttribute(EditorBrowsableState.Never)]
			[DebuggerHidden()]
			internal global::System.Type GetWrappedType()
			{
				return typeof(MyWebServices);
			}
			[EditorBrowsableAttribute(EditorBrowsableState.Never)]
			[DebuggerHidden()]
			public override string ToString()
			{
				return base.ToString();
			}


			[DebuggerHidden()]
			private static T Create__Instance__<T>(T instance) where T : new()
			{
				T result;

				if (instance == null)
				{
					result = global::System.Activator.CreateInstance<T>();

				}

				else
				{
					result = instance;
				}

				return result;
			}


			[DebuggerHidden()]

			private void Dispose__Instance__<T>(ref T instance)
			{
				instance = default(T);
			}



			[DebuggerHidden()]
			[EditorBrowsableAttribute(EditorBrowsableState.Never)]
			public MyWebServices()
			{
			}

		}


		[EditorBrowsableAttribute(EditorBrowsableState.Never)]
		[ComVisible(false)]
		internal sealed class InstanceProvider<T0> where T0 : new()

		{
			private readonly ContextValue<T0> contextValue;



			[DebuggerHidden()]
			internal T0 Instance()
			{
				T0 instance = contextValue.Value;

				if (instance == null)
				{
					instance = new T0();
					contextValue.Value = instance;
				}

				return instance;
			}



			[DebuggerHidden()]
			[EditorBrowsableAttribute(EditorBrowsableState.Never)]

			public InstanceProvider()

			{
				contextValue = new ContextValue<T0>();
			}
		}
    }
