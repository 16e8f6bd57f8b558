/*
 * Collection of subconto kinds. Each lookup wraps the host result in a new SubcontoKind with this
 * collection as parent.
 */
using GALRIRIX.Interop.Application1C.Interfaces;
namespace GALRIRIX.Interop.Application1C.Objects
{
	public class SubcontoKinds : BaseObject, GALRIRIX.Interop.Application1C.Interfaces.ISubcontoKinds
	{
		public SubcontoKinds(object parent):base(parent)
		{}
		public int Count()
		{
			// The result is unboxed directly as int, so the host must return a boxed int.
			return (int)InvokeMethod("Count");
		}
		public GALRIRIX.Interop.Application1C.Interfaces.ISubcontoKind ValueByIndex(int index)
		{
			return new Objects.SubcontoKind(this).Update(InvokeMethod("ValueByIndex", index)) as Interfaces.ISubcontoKind;
		}
		public GALRIRIX.Interop.Application1C.Interfaces.ISubcontoKind ValueByIdentifier(string identifier)
		{
			return new Objects.SubcontoKind(this).Update(InvokeMethod("ValueByIdentifier", identifier)) as Interfaces.ISubcontoKind;
		}
	}
}
