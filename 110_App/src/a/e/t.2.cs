/*
 * Builds a z.m from context.sbo and the sbx of context read as a.B.C, using sbx as it stands
 * without filling in defaults.
 */
namespace a.e
{
	public class t : z.C
	{
		public t() : base(j.q.E, cga.dsx.cDX(), cga.dsx.CvV(), cga.dsx.Cvv())
		{
		}

		public override a.d.o A(j.R context, z.a owner)
		{
			return null;
		}

		public override global::j.k A(global::j.R context)
		{
			return new global::z.m(context.sbo, ((object)context as global::a.B.C).sbx);
		}
	}
}
