/*
 * Only the owner overload builds anything: an a.g.M for owner cast to G, with rzo being the
 * negation of context.sbv.scf.a().
 */
namespace a.e
{
	public class U : z.C
	{
		public U() : base(j.q.A, cga.dsx.cDx(), cga.dsx.CvV(), cga.dsx.Cvv())
		{
		}

		public override a.d.o A(global::j.R context, z.a owner)
		{
			return new global::a.g.M((G)(object)owner, context.sbo)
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
