/*
 * A z.C subclass whose context overload of A wraps context.sbo in a z.L, while the owner overload
 * returns null.
 */
using System.Windows.Forms;

namespace a.d
{
	public class U : z.C
	{
		public U() : base(j.q.B, cga.dsx.caz(), cga.dsx.cBA(), cga.dsx.cBa())
		{
		}

		public override a.d.o A(j.R context, z.a owner)
		{
			return null;
		}

		public override global::j.k A(j.R context)
		{
			return new z.L(context.sbo);
		}
	}
}
