/*
 * Builds a z.m from context.sbo and the context's sbx, first filling sbx with fixed values
 * whenever it still equals its default; the owner overload returns null.
 */
using System;

namespace a.e
{
	public class T : z.C
	{
		public T() : base(j.q.D, cga.dsx.cDw(), cga.dsx.CvV(), cga.dsx.Cvv())
		{
		}

		public override a.d.o A(j.R context, z.a owner)
		{
			return null;
		}

		public override global::j.k A(global::j.R context)
		{
			// This cast requires every context passed here to be an a.B.C; any other type throws
			// InvalidCastException.
			global::a.B.C textContext = (global::a.B.C)(object)context;
			// These writes land in the context's own sbx, so later calls with the same context
			// skip this block.
			if (textContext.sbx.Equals(default(global::K.a)))
			{
				textContext.sbx.slm = true;
				textContext.sbx.slh = cga.dsx.Bqi();
				textContext.sbx.slk = '"';
				textContext.sbx.slg = ',';
				textContext.sbx.slj = false;
			}
			return new global::z.m(context.sbo, textContext.sbx);
		}
	}
}
