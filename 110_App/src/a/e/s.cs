/*
 * Returns an a.g.U for owner cast to G, with false as third argument and rzo negating
 * context.sbv.scf.a(); the context overload gives null.
 */
namespace a.e
{
	public class s : z.C
	{
		public s() : base(j.q.a, cga.dsx.CvW(), cga.dsx.Cvw(), cga.dsx.CvX())
		{
		}

		public override a.d.o A(global::j.R context, z.a owner)
		{
			return new global::a.g.U((G)(object)owner, context.sbo, false)
			{
				rzo = !context.sbv.scf.a()
			};
		}

		public override global::j.k A(global::j.R context)
		{
			return null;
		}
	}
}
