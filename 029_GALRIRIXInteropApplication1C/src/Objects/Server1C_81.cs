namespace GALRIRIX.Interop.Application1C.Objects
{
	/// <summary>
	/// Класс для объектов с общими параметрами 1С8.1
	/// </summary>
	public class Server1C_81 : Server1C_8
	{
		/// <summary>
		/// Same behaviour as the 8.0 class, but uses the ProgID "v81.COMConnector".
		/// </summary>
		public Server1C_81() : base("v81.COMConnector"){}
	}
}
