/*
 * Builds the envelope choices for a paper-size combo box and selects the one that matches the
 * saved envelope size. FillPaperSizeCombo takes the standard entries from
 * EnvelopeSpec.GetStandartEnvelopeParams, then appends a CustomEnvelopeSpec for each remaining
 * blank in the shared blank manager. It moves the manager's CurrentIndex from item to item while
 * doing so, and restores it at the end.
 */
using System;
using System.Collections;
using System.Windows.Forms;

namespace GALRIRIX.PrintEnvelope
{
	internal class CustomEnvelopeSpec : EnvelopeSpec
	{
		protected CustomEnvelopeSpec()
		{
		}

		/// <summary>
		/// Type and index are set before PrepareName because the name is built from Type.
		/// </summary>
		public static CustomEnvelopeSpec CreateCustom(int iCustomBlank, IEnumerable sizes, bool IgnoreSize, bool FixSizeA4)
		{
			CustomEnvelopeSpec r = new CustomEnvelopeSpec();
			r.SetCustomBlankIndex(iCustomBlank);
			r.PrepareName(sizes, IgnoreSize, FixSizeA4);
			return r;
		}

		/// <summary>
		/// The base version points StdImgPath at the settings path; a custom blank clears it
		/// instead.
		/// </summary>
		public override void UpdateManagerImagePath()
		{
			GALRIRIX.PrintEnvelope.CustomBlank.Manager blankmgr = GALRIRIX.PrintEnvelope.CustomBlank.Manager.Instance;
			blankmgr.StdImgPath = null;
		}

		/// <summary>Устанавливает собственный элемент в качестве текущего в выпадающем списке конвертов</summary>
		/// <param name="cboxEnvelope">Выпадающий список размера конвертов</param>
		internal static void SetCurrentItemOnLast(ComboBox cboxEnvelope)
		{
			cboxEnvelope.SelectedIndex = cboxEnvelope.Items.Count-1;
		}


		/// <summary>
		/// Selects the last item when its Type equals the saved envelope size, but selects a custom
		/// blank only when its index equals iCustomBlank. It runs after every add, so the last
		/// matching item wins.
		/// </summary>
		internal static void SafeSetCurrentItemOnLast(ComboBox cboxEnvelope, int iCustomBlank)
		{
			Settings settings = Settings.GetInstance();
			GALRIRIX.PrintEnvelope.CustomBlank.Manager blankmgr = GALRIRIX.PrintEnvelope.CustomBlank.Manager.Instance;
		
			ComboBox.ObjectCollection c = cboxEnvelope.Items;
			if (c.Count != 0)
			{
				System.Object o = c[c.Count-1];
				EnvelopeSpec spec = (EnvelopeSpec)o;
				if(spec.Type == settings.AEnvelopeSize)
				{
					if(!(spec.Type == EnvelopeSize.CustomBlank && iCustomBlank != spec.iCustomBlank))
						CustomEnvelopeSpec.SetCurrentItemOnLast(cboxEnvelope);
				}
			}
		}


		internal static void FillPaperSizeCombo(ComboBox cboxEnvelope, IEnumerable sizes, bool IgnoreSize, bool FixSizeA4)
		{
			Settings settings = Settings.GetInstance();
			GALRIRIX.PrintEnvelope.CustomBlank.Manager blankmgr = GALRIRIX.PrintEnvelope.CustomBlank.Manager.Instance;

			int iCurrentIndex = blankmgr.CurrentIndex;
			try
			{
				ComboBox.ObjectCollection c = cboxEnvelope.Items;
				c.Clear();
                int i = 0;
                IList aa = EnvelopeSpec.GetStandartEnvelopeParams();
                foreach (EnvelopeSpec e in aa)
                {
                    // Each name is built while the manager points at that item's blank.
                    blankmgr.CurrentIndex = e.iCustomBlank;
                    e.PrepareName(sizes, IgnoreSize, FixSizeA4);
                    c.Add(e);
                    SafeSetCurrentItemOnLast(cboxEnvelope, iCurrentIndex);
                    // Hard-coded entries carry -1, so this gives 0. After standard customs 0 and 1
                    // it gives 2, and the loop below starts at blank 2.
                    i = e.iCustomBlank + 1;
                }
                while (i < blankmgr.Blanks.Length)
                {
                    blankmgr.CurrentIndex = i;
                    c.Add(CreateCustom(i, sizes, IgnoreSize, FixSizeA4));
                    SafeSetCurrentItemOnLast(cboxEnvelope, iCurrentIndex);
                    i++;
                }
			}
			finally
			{
				// Restores the caller's blank even if building an item throws.
				blankmgr.CurrentIndex = iCurrentIndex;
			}
		}
	}
}
