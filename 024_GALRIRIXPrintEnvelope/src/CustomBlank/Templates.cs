/*
 * Builds the default layouts of two printable blanks, an envelope and a notice, and repairs stored
 * blanks against those defaults. GetEnvelopePage and GetNotifyPage each construct a fresh
 * PageSpecification of named fields, each holding a font-height range, a color and lists of
 * text-line positions. BuildEnvelopeBlank and BuildNotifyBlank wrap those pages in a sized
 * CustomBlankTemplate. NormalizeBlank rebuilds the template for the blank's type, walks the stored
 * pages by position and matches fields by Name. It copies default colors, pads missing line
 * positions, disables defaults the stored page lacks and drops unmatched fields not marked as
 * cloned. Because matching is by Name string, the Name values set below act as keys between saved
 * blanks and this code.
 */
using System.Collections.Generic;
using System.Drawing;
using System.Collections;

namespace GALRIRIX.PrintEnvelope.CustomBlank
{
	/// <summary>
	/// Holds only static members and a private constructor, so it is used purely as a factory and
	/// repair routine. Each call to a page builder creates new field and location objects, so
	/// callers can modify a returned page without affecting later calls.
	/// </summary>
	public class Templates
	{
	    /// <summary>
	    /// Color shared by the sender-notes fields on both pages and by the second notes field on
	    /// the envelope. Its RGB value equals m_ColorForPostOffice, so these fields print in the
	    /// same color. NormalizeBlank copies default colors onto matched stored fields, so changing
	    /// this value recolors those fields in every normalized blank.
	    /// </summary>
	    private static Color m_ColorForNote = Color.FromArgb(200, 200, 0);
	    /// <summary>
	    /// Color assigned to most numeric and document fields on both pages, including every
	    /// disabled bank, passport, tax and registration field. Changing it changes them all at
	    /// once, and also changes stored blanks once they are normalized.
	    /// </summary>
	    private static Color m_ColorForNumber = Color.FromArgb(0x00, 0xff, 0x00);
	    /// <summary>
	    /// Used only by the PostIndexSpecification fields: the barcode index on each page and the
	    /// disabled sender barcode on the notice.
	    /// </summary>
	    private static Color m_ColorForPostIndex = Color.FromArgb(0x00, 0xcc, 0x00);
	    /// <summary>
	    /// Used by the postoffice_where field on both pages. It has the same RGB triple as
	    /// m_ColorForNote.
	    /// </summary>
	    private static Color m_ColorForPostOffice = Color.FromArgb(200, 200, 0);

	    /// <summary>
	    /// Page count used when NormalizeBlank builds an envelope template. Stored envelope pages
	    /// at index 0 and 1 are paired with that template's pages. Later indexes get a freshly
	    /// built envelope page. A blank with no pages receives only the first of these pages.
	    /// </summary>
	    public const int COUNT_PAGES = 2;

		/// <summary>
		/// Private so that no instance can be created; every member is static.
		/// </summary>
		private Templates()
		{}

		/// <summary>
		/// Returns a new envelope page on each call. Fields are built first and added at the end.
		/// The AddField order, not the construction order, decides the order NormalizeBlank
		/// restores on stored envelope pages. Every field built locally here uses the font named
		/// Verdana, and each keeps MinFontHeight no greater than MaxFontHeight.
		/// </summary>
		public static PageSpecification GetEnvelopePage()
		{
			PageSpecification page = new PageSpecification();

		    // The first address block. Only this field and document_numbers are bold on the
		    // envelope. Its font height may range from 3 to 5. The two enabled lines both end at
		    // the same right edge: 85 + 64.5 = 149.5 and 77.5 + 72 = 149.5. The first line is
		    // shorter because it starts further right.
		    FieldSpecification need_to = new FieldSpecification();
		    need_to.Enabled = true;
		    need_to.FontName = "Verdana";
			need_to.MaxFontHeight = 5;
			need_to.MinFontHeight = 3;
			need_to.Bold = true;
			need_to.Color = Color.FromArgb(0x00, 0x00, 0xff);
		    need_to.Name = "строки «Кому»";
			// NormalLocation order matters beyond layout. NormalizeFields pads a stored field by
			// index, so a stored field holding two lines receives entries 2 and 3 of this list.
			// Inserting or reordering entries here changes what older stored blanks receive.
			TextLineLocation toenv_1 = new TextLineLocation();
            toenv_1.Enabled = true;
            toenv_1.Length = 64.5F;
			toenv_1.X = 85;
			toenv_1.Y = 50.5F;
			need_to.NormalLocation.Add(toenv_1);
            TextLineLocation toenv_2 = new TextLineLocation();
            toenv_2.Enabled = true;
            toenv_2.Length = 72F;
			toenv_2.X = 77.5F;
			toenv_2.Y = 57;
			need_to.NormalLocation.Add(toenv_2);
			// Entries 2 and 3 sit at X = 10 on the same rows as entries 0 and 1, at Y 50.5 and 57.
			// They never set Enabled, so their state is whatever TextLineLocation starts with.
			TextLineLocation toenv_1v = new TextLineLocation();
			toenv_1v.Length = 60;
			toenv_1v.X = 10;
			toenv_1v.Y = 50.5F;
			need_to.NormalLocation.Add(toenv_1v);
			TextLineLocation toenv_2v = new TextLineLocation();
			toenv_2v.Length = 60;
			toenv_2v.X = 10;
			toenv_2v.Y = 57;
			need_to.NormalLocation.Add(toenv_2v);
            // The single ExtraLocation entry lies one row above the first normal line. The rows
            // here are spaced 6.5 apart: 44, 50.5, 57. It shares X and length with toenv_2, so it
            // also ends at 149.5.
            TextLineLocation toenv_3 = new TextLineLocation();
            toenv_3.Enabled = true;
            toenv_3.Length = 72F;
			toenv_3.X = 77.5F;
			toenv_3.Y = 44;
			need_to.ExtraLocation.Add(toenv_3);

			// Continues the 6.5 row spacing under the first address block: 57 + 6.5 = 63.5. It
			// starts at X 85 with length 64.5 like toenv_1, so all three rows share the right edge
			// at 149.5.
			FieldSpecification phone = new FieldSpecification();
            phone.Enabled = true;
            phone.FontName = "Verdana";
			phone.MaxFontHeight = 5;
			phone.MinFontHeight = 3;
			phone.Color = Color.FromArgb(0x00, 0x64, 0xff);
		    phone.Name = "Телефон получателя";
			TextLineLocation tophone = new TextLineLocation();
            tophone.Enabled = true;
            tophone.Length = 64.5F;
			tophone.X = 85;
			tophone.Y = 63.5F;
			phone.NormalLocation.Add(tophone);

            // The second address block has four enabled lines at Y 70, 76.5, 83 and 90.5. The gaps
            // are 6.5, 6.5 and then 7.5. As above, the first line starts at 85 and the others at
            // 77.5, all ending at 149.5. Its color differs from need_to, so the two blocks print
            // in different blues.
            FieldSpecification need_to_1 = new FieldSpecification();
            need_to_1.Enabled = true;
            need_to_1.FontName = "Verdana";
            need_to_1.MaxFontHeight = 5;
            need_to_1.MinFontHeight = 3;
            need_to_1.Color = Color.FromArgb(0x00, 0xc0, 0xff);
            need_to_1.Name = "строки «Куда»";
            TextLineLocation to_1 = new TextLineLocation();
            to_1.Enabled = true;
            to_1.Length = 64.5F;
            to_1.X = 85;
            to_1.Y = 70F;
            need_to_1.NormalLocation.Add(to_1);
            TextLineLocation to_2 = new TextLineLocation();
            to_2.Enabled = true;
            to_2.Length = 72F;
            to_2.X = 77.5F;
            to_2.Y = 76.5F;
            need_to_1.NormalLocation.Add(to_2);
            TextLineLocation to_3 = new TextLineLocation();
            to_3.Enabled = true;
            to_3.Length = 72F;
            to_3.X = 77.5F;
            to_3.Y = 83.0F;
            need_to_1.NormalLocation.Add(to_3);
            TextLineLocation to_4 = new TextLineLocation();
            to_4.Enabled = true;
            to_4.Length = 72F;
            to_4.X = 77.5F;
            to_4.Y = 90.5F;
            need_to_1.NormalLocation.Add(to_4);

            // The extra line for this block sits at X = 10 on the row of to_3 (Y 83) and does not
            // set Enabled.
            TextLineLocation to_3v = new TextLineLocation();
            to_3v.Length = 60;
            to_3v.X = 10;
            to_3v.Y = 83;
            need_to_1.ExtraLocation.Add(to_3v);

			// Uses a larger range, 5 to 7, than the text fields around it. The line spans from 78
			// to 112.5 (78 + 34.5) at Y 95.5, below the last address row at 90.5.
			FieldSpecification postindex = new FieldSpecification();
            postindex.Enabled = true;
            postindex.FontName = "Verdana";
			postindex.MaxFontHeight = 7;
			postindex.MinFontHeight = 5;
            postindex.Color = Color.FromArgb(0xcc, 0x33, 0xcc);
		    postindex.Name = "Индекс места назначения";
			TextLineLocation indexto = new TextLineLocation();
            indexto.Enabled = true;
            indexto.Length = 34.5F;
			indexto.X = 78;
			indexto.Y = 95.5F;
			postindex.NormalLocation.Add(indexto);

		    // A PostIndexSpecification, which AddField accepts beside plain fields. Min and max
		    // height are both 11, so the size is fixed rather than a range. The line spans 19.7 to
		    // 70.7 (19.7 + 51) at Y 99.5, the lowest position on the envelope page.
		    PostIndexSpecification post_barcode = new PostIndexSpecification();
            post_barcode.Enabled = true;
            post_barcode.FontName = "Verdana";
            post_barcode.MaxFontHeight = 11;
            post_barcode.MinFontHeight = 11;
            post_barcode.Color = m_ColorForPostIndex;
            post_barcode.Name = "Индекс для машинной обработки";
		    TextLineLocation post = new TextLineLocation();
            post.Enabled = true;
            post.Length = 51;
		    post.X = 19.7F;
		    post.Y = 99.5F;
            post_barcode.NormalLocation.Add(post);

			// Of the four normal lines, only the first enables itself. Entries 1 to 3 are short
			// 10-unit lines at X 5 and Y 0, 6 and 12, and keep TextLineLocation's default Enabled
			// state. When NormalizeFields pads a stored one-line field, entries 1 to 3 are what
			// gets appended.
			FieldSpecification need_from = new FieldSpecification();
            need_from.Enabled = true;
            need_from.FontName = "Verdana";
			need_from.MaxFontHeight = 5;
			need_from.MinFontHeight = 3;
            need_from.Color = Color.FromArgb(128, 0, 0);
		    need_from.Name = "строки «От кого»";
			// Spans 17 to 47 at Y 5, the same row as numer_from and notegroup further right.
			TextLineLocation fromenv_1 = new TextLineLocation();
            fromenv_1.Enabled = true;
            fromenv_1.Length = 30;
			fromenv_1.X = 17;
			fromenv_1.Y = 5;
			need_from.NormalLocation.Add(fromenv_1);
			TextLineLocation fromenv_2 = new TextLineLocation();
			fromenv_2.Length = 10;
			fromenv_2.X = 5;
			fromenv_2.Y = 0;
			need_from.NormalLocation.Add(fromenv_2);
			TextLineLocation fromenv_3 = new TextLineLocation();
			fromenv_3.Length = 10;
			fromenv_3.X = 5;
			fromenv_3.Y = 6;
			need_from.NormalLocation.Add(fromenv_3);
			TextLineLocation fromenv_4 = new TextLineLocation();
			fromenv_4.Length = 10;
			fromenv_4.X = 5;
			fromenv_4.Y = 12;
			need_from.NormalLocation.Add(fromenv_4);

			// Extra line placed directly above fromenv_1: same X and length, Y 0 instead of 5.
			TextLineLocation fromenv_1v = new TextLineLocation();
            fromenv_1v.Enabled = true;
            fromenv_1v.Length = 30;
			fromenv_1v.X = 17;
			fromenv_1v.Y = 0;
			need_from.ExtraLocation.Add(fromenv_1v);

            // Spans 17 to 72.5 (17 + 55.5) at Y 11.5, on the row that also carries weight, rate
            // and the extra line of where_from.
            FieldSpecification phone_from = new FieldSpecification();
            phone_from.Enabled = true;
            phone_from.FontName = "Verdana";
            phone_from.MaxFontHeight = 5;
            phone_from.MinFontHeight = 3;
            phone_from.Color = Color.FromArgb(190, 0, 0);
            phone_from.Name = "Телефон отправителя";
            TextLineLocation fromphone = new TextLineLocation();
            fromphone.Enabled = true;
            fromphone.Length = 55.5F;
            fromphone.X = 17;
            fromphone.Y = 11.5F;
            phone_from.NormalLocation.Add(fromphone);

		    // Four enabled rows at Y 18, 24.5, 31.5 and 38. The first starts at 17 and the next
		    // two at 5, all ending at 72.5 (17 + 55.5 and 5 + 67.5). The last row ends at 40.5 (5
		    // + 35.5), which leaves room for postfrom starting at 42 on nearly the same row (Y
		    // 39).
		    FieldSpecification where_from = new FieldSpecification();
            where_from.Enabled = true;
            where_from.FontName = "Verdana";
		    where_from.MaxFontHeight = 5;
		    where_from.MinFontHeight = 3;
		    where_from.Color = Color.FromArgb(0xff, 0x00, 0x00);
		    where_from.Name = "строки «Откуда»";
			TextLineLocation whereenv_1 = new TextLineLocation();
            whereenv_1.Enabled = true;
			whereenv_1.Length = 55.5F;
			whereenv_1.X = 17;
			whereenv_1.Y = 18F;
			where_from.NormalLocation.Add(whereenv_1);
			TextLineLocation whereenv_2 = new TextLineLocation();
            whereenv_2.Enabled = true;
			whereenv_2.Length = 67.5F;
			whereenv_2.X = 5;
			whereenv_2.Y = 24.5F;
			where_from.NormalLocation.Add(whereenv_2);
			TextLineLocation whereenv_3 = new TextLineLocation();
            whereenv_3.Enabled = true;
			whereenv_3.Length = 67.5F;
			whereenv_3.X = 5;
			whereenv_3.Y = 31.5F;
			where_from.NormalLocation.Add(whereenv_3);
			TextLineLocation whereenv_4 = new TextLineLocation();
            whereenv_4.Enabled = true;
			whereenv_4.Length = 35.5F;
			whereenv_4.X = 5;
			whereenv_4.Y = 38;
			where_from.NormalLocation.Add(whereenv_4);

			// The only extra line here, at X 75 and Y 11.5. It does not set Enabled.
			TextLineLocation whereenv_1v = new TextLineLocation();
			whereenv_1v.Length = 35.5F;
			whereenv_1v.X = 75;
			whereenv_1v.Y = 11.5F;
			where_from.ExtraLocation.Add(whereenv_1v);

			// Spans 42 to 72 at Y 39, filling the gap to the right of whereenv_4, with a 3 to 4
			// height range.
			FieldSpecification postfrom = new FieldSpecification();
            postfrom.Enabled = true;
            postfrom.FontName = "Verdana";
			postfrom.MaxFontHeight = 4;
			postfrom.MinFontHeight = 3;
            postfrom.Color = Color.FromArgb(204, 51, 204);
		    postfrom.Name = "Индекс места отправления";
			TextLineLocation indexfrom = new TextLineLocation();
            indexfrom.Enabled = true;
			indexfrom.Length = 30;
			indexfrom.X = 42;
			indexfrom.Y = 39;
			postfrom.NormalLocation.Add(indexfrom);

            // Uses the shared number color. Spans 77 to 137 at Y 5.
            FieldSpecification numer_from = new FieldSpecification();
            numer_from.Enabled = true;
            numer_from.FontName = "Verdana";
            numer_from.MaxFontHeight = 5;
            numer_from.MinFontHeight = 3;
            numer_from.Color = m_ColorForNumber;
            numer_from.Name = "Исходящий номер";
            TextLineLocation numer = new TextLineLocation();
            numer.Enabled = true;
            numer.Length = 60.0F;
            numer.X = 77;
            numer.Y = 5F;
            numer_from.NormalLocation.Add(numer);

            // Four enabled rows at X 5, Y 50.5, 57, 63.5 and 70. These are the same Y values as
            // toenv_1v, toenv_2v, tophone and to_1, on the left side of the page. The extra row
            // continues upward at Y 44.
            FieldSpecification note = new FieldSpecification();
            note.Enabled = true;
            note.FontName = "Verdana";
            note.MaxFontHeight = 5;
            note.MinFontHeight = 3;
            note.Color = m_ColorForNote;
            note.Name = "Отметки отправителя";
            TextLineLocation notenv_1 = new TextLineLocation();
            notenv_1.Enabled = true;
            notenv_1.Length = 67.5F;
            notenv_1.X = 5;
            notenv_1.Y = 50.5F;
            note.NormalLocation.Add(notenv_1);
            TextLineLocation notenv_2 = new TextLineLocation();
            notenv_2.Enabled = true;
            notenv_2.Length = 67.5F;
            notenv_2.X = 5;
            notenv_2.Y = 57;
            note.NormalLocation.Add(notenv_2);
            TextLineLocation notenv_3 = new TextLineLocation();
            notenv_3.Enabled = true;
            notenv_3.Length = 67.5F;
            notenv_3.X = 5;
            notenv_3.Y = 63.5F;
            note.NormalLocation.Add(notenv_3);
            TextLineLocation notenv_4 = new TextLineLocation();
            notenv_4.Enabled = true;
            notenv_4.Length = 67.5F;
            notenv_4.X = 5;
            notenv_4.Y = 70;
            note.NormalLocation.Add(notenv_4);

            // Mirrors toenv_3: the extra row sits one step of 6.5 above the first normal row.
            TextLineLocation notenv_1v = new TextLineLocation();
            notenv_1v.Enabled = true;
            notenv_1v.Length = 67.5F;
            notenv_1v.X = 5;
            notenv_1v.Y = 44;
            note.ExtraLocation.Add(notenv_1v);

		    // Spans 50 to 72.5 at Y 5, with its extra row at Y 0. This envelope field shares the
		    // variable name notegroup with a notice field that carries a different Name. During
		    // normalization only the Name counts, so these are unrelated fields.
		    FieldSpecification notegroup = new FieldSpecification();
		    notegroup.Enabled = true;
		    notegroup.FontName = "Verdana";
		    notegroup.MaxFontHeight = 5;
		    notegroup.MinFontHeight = 3;
		    notegroup.Color = m_ColorForNote;
		    notegroup.Name = "Особые отметки";
		    TextLineLocation notegroupenv_1 = new TextLineLocation();
		    notegroupenv_1.Enabled = true;
		    notegroupenv_1.Length = 22.5F;
		    notegroupenv_1.X = 50;
		    notegroupenv_1.Y = 5;
		    notegroup.NormalLocation.Add(notegroupenv_1);

		    TextLineLocation notegroupenv_1v = new TextLineLocation();
		    notegroupenv_1v.Enabled = true;
		    notegroupenv_1v.Length = 22.5F;
		    notegroupenv_1v.X = 50;
		    notegroupenv_1v.Y = 0;
		    notegroup.ExtraLocation.Add(notegroupenv_1v);
		    
            // Two enabled rows at X 5, Y 76.5 and 83, directly below the last note row at 70,
            // continuing the 6.5 spacing. The notice page builds this field with identical
            // coordinates.
            FieldSpecification postoffice_where = new FieldSpecification();
            postoffice_where.Enabled = true;
            postoffice_where.FontName = "Verdana";
            postoffice_where.MaxFontHeight = 5;
            postoffice_where.MinFontHeight = 3;
            postoffice_where.Color = m_ColorForPostOffice;
            postoffice_where.Name = "Почтампт";
            TextLineLocation postoffice_whereenv_1 = new TextLineLocation();
            postoffice_whereenv_1.Enabled = true;
            postoffice_whereenv_1.Length = 67.5F;
            postoffice_whereenv_1.X = 5;
            postoffice_whereenv_1.Y = 76.5F;
            postoffice_where.NormalLocation.Add(postoffice_whereenv_1);
            TextLineLocation postoffice_whereenv_2 = new TextLineLocation();
            postoffice_whereenv_2.Enabled = true;
            postoffice_whereenv_2.Length = 67.5F;
            postoffice_whereenv_2.X = 5;
            postoffice_whereenv_2.Y = 83;
            postoffice_where.NormalLocation.Add(postoffice_whereenv_2);

            // weight and rate share row Y 11.5. weight spans 84 to 104 and rate spans 110 to 130,
            // leaving a 6-unit gap.
            FieldSpecification weight = new FieldSpecification();
            weight.Enabled = true;
            weight.FontName = "Verdana";
            weight.MaxFontHeight = 5;
            weight.MinFontHeight = 3;
            weight.Color = m_ColorForNumber;
            weight.Name = "Вес";
            TextLineLocation weightenv_1 = new TextLineLocation();
            weightenv_1.Enabled = true;
            weightenv_1.Length = 20;
            weightenv_1.X = 84;
            weightenv_1.Y = 11.5F;
            weight.NormalLocation.Add(weightenv_1);

            FieldSpecification rate = new FieldSpecification();
            rate.Enabled = true;
            rate.FontName = "Verdana";
            rate.MaxFontHeight = 5;
            rate.MinFontHeight = 3;
            rate.Color = m_ColorForNumber;
            rate.Name = "Плата за пересылку";
            TextLineLocation rateenv_1 = new TextLineLocation();
            rateenv_1.Enabled = true;
            rateenv_1.Length = 20;
            rateenv_1.X = 110;
            rateenv_1.Y = 11.5F;
            rate.NormalLocation.Add(rateenv_1);

			// declaredp at Y 18 and payment at Y 24.5 both span 77 to 137. They stack under
			// numer_from at Y 5 and the weight/rate row at 11.5.
			FieldSpecification declaredp = new FieldSpecification();
            declaredp.Enabled = true;
            declaredp.FontName = "Verdana";
			declaredp.MaxFontHeight = 5;
			declaredp.MinFontHeight = 3;
            declaredp.Color = m_ColorForNumber;
		    declaredp.Name = "Сумма объявленной ценности";
			TextLineLocation declaredenv_1 = new TextLineLocation();
            declaredenv_1.Enabled = true;
			declaredenv_1.Length = 60.0F;
			declaredenv_1.X = 77;
			declaredenv_1.Y = 18F;
			declaredp.NormalLocation.Add(declaredenv_1);

			FieldSpecification payment = new FieldSpecification();
			payment.Enabled = true;
            payment.FontName = "Verdana";
			payment.MaxFontHeight = 5;
			payment.MinFontHeight = 3;
            payment.Color = m_ColorForNumber;
		    payment.Name = "Сумма наложенного платежа";
			TextLineLocation payenv_1 = new TextLineLocation();
            payenv_1.Enabled = true;
			payenv_1.Length = 60.0F;
			payenv_1.X = 77;
			payenv_1.Y = 24.5F;
			payment.NormalLocation.Add(payenv_1);

		    // Enabled, bold and in the same blue as need_to. Its single line uses the same X, Y
		    // and length as payment, so both print in one spot when both hold text.
		    FieldSpecification document_numbers = new FieldSpecification();
            document_numbers.Enabled = true;
            document_numbers.FontName = "Verdana";
		    document_numbers.MaxFontHeight = 5;
		    document_numbers.MinFontHeight = 3;
            document_numbers.Bold = true;
            document_numbers.Color = Color.FromArgb(0x00, 0x00, 0xff);
		    document_numbers.Name = "Номера документов";
            TextLineLocation documents_1 = new TextLineLocation();
            documents_1.Enabled = true;
            documents_1.Length = 60.0F;
            documents_1.X = 77;
            documents_1.Y = 24.5F;
            document_numbers.NormalLocation.Add(documents_1);

            // Ten bank-detail fields follow, for sender and recipient. Each is disabled at field
            // level with a fixed height of 6, while its one line is enabled. All ten share the
            // single position X 70, Y 5, length 67.5.
            FieldSpecification docnumberorg = new FieldSpecification();
            docnumberorg.Enabled = false;
            docnumberorg.FontName = "Verdana";
            docnumberorg.MaxFontHeight = 6;
            docnumberorg.MinFontHeight = 6;
            docnumberorg.Color = m_ColorForNumber;
            docnumberorg.Name = "Расчетный счет отправителя";
            TextLineLocation docnumberorgenv_1 = new TextLineLocation();
            docnumberorgenv_1.Enabled = true;
            docnumberorgenv_1.Length = 67.5F;
            docnumberorgenv_1.X = 70;
            docnumberorgenv_1.Y = 5;
            docnumberorg.NormalLocation.Add(docnumberorgenv_1);

            FieldSpecification docbankorg = new FieldSpecification();
            docbankorg.Enabled = false;
            docbankorg.FontName = "Verdana";
            docbankorg.MaxFontHeight = 6;
            docbankorg.MinFontHeight = 6;
            docbankorg.Color = m_ColorForNumber;
            docbankorg.Name = "Название банка отправителя";
            TextLineLocation docbankorgenv_1 = new TextLineLocation();
            docbankorgenv_1.Enabled = true;
            docbankorgenv_1.Length = 67.5F;
            docbankorgenv_1.X = 70;
            docbankorgenv_1.Y = 5;
            docbankorg.NormalLocation.Add(docbankorgenv_1);

            FieldSpecification docbikorg = new FieldSpecification();
            docbikorg.Enabled = false;
            docbikorg.FontName = "Verdana";
            docbikorg.MaxFontHeight = 6;
            docbikorg.MinFontHeight = 6;
            docbikorg.Color = m_ColorForNumber;
            docbikorg.Name = "БИК отправителя";
            TextLineLocation docbikenv_1 = new TextLineLocation();
            docbikenv_1.Enabled = true;
            docbikenv_1.Length = 67.5F;
            docbikenv_1.X = 70;
            docbikenv_1.Y = 5;
            docbikorg.NormalLocation.Add(docbikenv_1);

            FieldSpecification doccross = new FieldSpecification();
            doccross.Enabled = false;
            doccross.FontName = "Verdana";
            doccross.MaxFontHeight = 6;
            doccross.MinFontHeight = 6;
            doccross.Color = m_ColorForNumber;
            doccross.Name = "К/с отправителя";
            TextLineLocation doccrossenv_1 = new TextLineLocation();
            doccrossenv_1.Enabled = true;
            doccrossenv_1.Length = 67.5F;
            doccrossenv_1.X = 70;
            doccrossenv_1.Y = 5;
            doccross.NormalLocation.Add(doccrossenv_1);

            FieldSpecification docrccorg = new FieldSpecification();
            docrccorg.Enabled = false;
            docrccorg.FontName = "Verdana";
            docrccorg.MaxFontHeight = 6;
            docrccorg.MinFontHeight = 6;
            docrccorg.Color = m_ColorForNumber;
            docrccorg.Name = "Название РКЦ отправителя";
            TextLineLocation docrccorgenv_1 = new TextLineLocation();
            docrccorgenv_1.Enabled = true;
            docrccorgenv_1.Length = 67.5F;
            docrccorgenv_1.X = 70;
            docrccorgenv_1.Y = 5;
            docrccorg.NormalLocation.Add(docrccorgenv_1);
      
            FieldSpecification docnumber = new FieldSpecification();
            docnumber.Enabled = false;
            docnumber.FontName = "Verdana";
            docnumber.MaxFontHeight = 6;
            docnumber.MinFontHeight = 6;
            docnumber.Color = m_ColorForNumber;
            docnumber.Name = "Расчетный счет получателя";
            TextLineLocation numberenv_1 = new TextLineLocation();
            numberenv_1.Enabled = true;
            numberenv_1.Length = 67.5F;
            numberenv_1.X = 70;
            numberenv_1.Y = 5;
            docnumber.NormalLocation.Add(numberenv_1);

            FieldSpecification docbank = new FieldSpecification();
            docbank.Enabled = false;
            docbank.FontName = "Verdana";
            docbank.MaxFontHeight = 6;
            docbank.MinFontHeight = 6;
            docbank.Color = m_ColorForNumber;
            docbank.Name = "Название банка получателя";
            TextLineLocation docbankenv_1 = new TextLineLocation();
            docbankenv_1.Enabled = true;
            docbankenv_1.Length = 67.5F;
            docbankenv_1.X = 70;
            docbankenv_1.Y = 5;
            docbank.NormalLocation.Add(docbankenv_1);

            FieldSpecification docbik = new FieldSpecification();
            docbik.Enabled = false;
            docbik.FontName = "Verdana";
            docbik.MaxFontHeight = 6;
            docbik.MinFontHeight = 6;
            docbik.Color = m_ColorForNumber;
            docbik.Name = "БИК получателя";
            TextLineLocation docbikenv_2 = new TextLineLocation();
            docbikenv_2.Enabled = true;
            docbikenv_2.Length = 67.5F;
            docbikenv_2.X = 70;
            docbikenv_2.Y = 5;
            docbik.NormalLocation.Add(docbikenv_2);

            FieldSpecification doccrossto = new FieldSpecification();
            doccrossto.Enabled = false;
            doccrossto.FontName = "Verdana";
            doccrossto.MaxFontHeight = 6;
            doccrossto.MinFontHeight = 6;
            doccrossto.Color = m_ColorForNumber;
            doccrossto.Name = "К/с получателя";
            TextLineLocation doccrosstoenv_1 = new TextLineLocation();
            doccrosstoenv_1.Enabled = true;
            doccrosstoenv_1.Length = 67.5F;
            doccrosstoenv_1.X = 70;
            doccrosstoenv_1.Y = 5;
            doccrossto.NormalLocation.Add(doccrosstoenv_1);

            FieldSpecification doccto = new FieldSpecification();
            doccto.Enabled = false;
            doccto.FontName = "Verdana";
            doccto.MaxFontHeight = 6;
            doccto.MinFontHeight = 6;
            doccto.Color = m_ColorForNumber;
            doccto.Name = "Название РКЦ получателя";
            TextLineLocation docctoenv_1 = new TextLineLocation();
            docctoenv_1.Enabled = true;
            docctoenv_1.Length = 67.5F;
            docctoenv_1.X = 70;
            docctoenv_1.Y = 5;
            doccto.NormalLocation.Add(docctoenv_1);

            // Twelve passport, tax-number and registration-number fields follow, for sender and
            // recipient. Each is disabled, uses the 3 to 5 range and the number color, and places
            // its one enabled line at X 77, Y 24.5, length 60. That is the position of payment and
            // document_numbers.
            FieldSpecification docserfrom = new FieldSpecification();
            docserfrom.Enabled = false;
            docserfrom.FontName = "Verdana";
            docserfrom.MaxFontHeight = 5;
            docserfrom.MinFontHeight = 3;
            docserfrom.Color = m_ColorForNumber;
            docserfrom.Name = "Серия паспорта отправителя";
            TextLineLocation docserfromenv_1 = new TextLineLocation();
            docserfromenv_1.Enabled = true;
            docserfromenv_1.Length = 60.0F;
            docserfromenv_1.X = 77;
            docserfromenv_1.Y = 24.5F;
            docserfrom.NormalLocation.Add(docserfromenv_1);

            FieldSpecification docnumfrom = new FieldSpecification();
            docnumfrom.Enabled = false;
            docnumfrom.FontName = "Verdana";
            docnumfrom.MaxFontHeight = 5;
            docnumfrom.MinFontHeight = 3;
            docnumfrom.Color = m_ColorForNumber;
            docnumfrom.Name = "Номер паспорта отправителя";
            TextLineLocation docnumfromenv_1 = new TextLineLocation();
            docnumfromenv_1.Enabled = true;
            docnumfromenv_1.Length = 60.0F;
            docnumfromenv_1.X = 77;
            docnumfromenv_1.Y = 24.5F;
            docnumfrom.NormalLocation.Add(docnumfromenv_1);

            FieldSpecification docdatefrom = new FieldSpecification();
            docdatefrom.Enabled = false;
            docdatefrom.FontName = "Verdana";
            docdatefrom.MaxFontHeight = 5;
            docdatefrom.MinFontHeight = 3;
            docdatefrom.Color = m_ColorForNumber;
            docdatefrom.Name = "Дата выдачи паспорта отправителя";
            TextLineLocation docdatefromenv_1 = new TextLineLocation();
            docdatefromenv_1.Enabled = true;
            docdatefromenv_1.Length = 60.0F;
            docdatefromenv_1.X = 77;
            docdatefromenv_1.Y = 24.5F;
            docdatefrom.NormalLocation.Add(docdatefromenv_1);

            FieldSpecification docwherefrom = new FieldSpecification();
            docwherefrom.Enabled = false;
            docwherefrom.FontName = "Verdana";
            docwherefrom.MaxFontHeight = 5;
            docwherefrom.MinFontHeight = 3;
            docwherefrom.Color = m_ColorForNumber;
            docwherefrom.Name = "Где выдан паспорт отправителя";
            TextLineLocation docwherefromenv_1 = new TextLineLocation();
            docwherefromenv_1.Enabled = true;
            docwherefromenv_1.Length = 60.0F;
            docwherefromenv_1.X = 77;
            docwherefromenv_1.Y = 24.5F;
            docwherefrom.NormalLocation.Add(docwherefromenv_1);

            FieldSpecification docserto = new FieldSpecification();
            docserto.Enabled = false;
            docserto.FontName = "Verdana";
            docserto.MaxFontHeight = 5;
            docserto.MinFontHeight = 3;
            docserto.Color = m_ColorForNumber;
            docserto.Name = "Серия паспорта получателя";
            TextLineLocation docsertoenv_1 = new TextLineLocation();
            docsertoenv_1.Enabled = true;
            docsertoenv_1.Length = 60.0F;
            docsertoenv_1.X = 77;
            docsertoenv_1.Y = 24.5F;
            docserto.NormalLocation.Add(docsertoenv_1);

            FieldSpecification docnumto = new FieldSpecification();
            docnumto.Enabled = false;
            docnumto.FontName = "Verdana";
            docnumto.MaxFontHeight = 5;
            docnumto.MinFontHeight = 3;
            docnumto.Color = m_ColorForNumber;
            docnumto.Name = "Номер паспорта получателя";
            TextLineLocation docnumtoenv_1 = new TextLineLocation();
            docnumtoenv_1.Enabled = true;
            docnumtoenv_1.Length = 60.0F;
            docnumtoenv_1.X = 77;
            docnumtoenv_1.Y = 24.5F;
            docnumto.NormalLocation.Add(docnumtoenv_1);

            FieldSpecification docdateto = new FieldSpecification();
            docdateto.Enabled = false;
            docdateto.FontName = "Verdana";
            docdateto.MaxFontHeight = 5;
            docdateto.MinFontHeight = 3;
            docdateto.Color = m_ColorForNumber;
            docdateto.Name = "Дата выдачи паспорта получателя";
            TextLineLocation docdatetoenv_1 = new TextLineLocation();
            docdatetoenv_1.Enabled = true;
            docdatetoenv_1.Length = 60.0F;
            docdatetoenv_1.X = 77;
            docdatetoenv_1.Y = 24.5F;
            docdateto.NormalLocation.Add(docdatetoenv_1);

            FieldSpecification docwhereto = new FieldSpecification();
            docwhereto.Enabled = false;
            docwhereto.FontName = "Verdana";
            docwhereto.MaxFontHeight = 5;
            docwhereto.MinFontHeight = 3;
            docwhereto.Color = m_ColorForNumber;
            docwhereto.Name = "Где выдан паспорт получателя";
            TextLineLocation docwheretoenv_1 = new TextLineLocation();
            docwheretoenv_1.Enabled = true;
            docwheretoenv_1.Length = 60.0F;
            docwheretoenv_1.X = 77;
            docwheretoenv_1.Y = 24.5F;
            docwhereto.NormalLocation.Add(docwheretoenv_1);

            FieldSpecification docinnorg = new FieldSpecification();
            docinnorg.Enabled = false;
            docinnorg.FontName = "Verdana";
            docinnorg.MaxFontHeight = 5;
            docinnorg.MinFontHeight = 3;
            docinnorg.Color = m_ColorForNumber;
            docinnorg.Name = "ИНН отправителя";
            TextLineLocation docinnorgenv_1 = new TextLineLocation();
            docinnorgenv_1.Enabled = true;
            docinnorgenv_1.Length = 60.0F;
            docinnorgenv_1.X = 77;
            docinnorgenv_1.Y = 24.5F;
            docinnorg.NormalLocation.Add(docinnorgenv_1);

		    FieldSpecification docinnto = new FieldSpecification();
		    docinnto.Enabled = false;
		    docinnto.FontName = "Verdana";
		    docinnto.MaxFontHeight = 5;
		    docinnto.MinFontHeight = 3;
		    docinnto.Color = m_ColorForNumber;
		    docinnto.Name = "ИНН получателя";
		    TextLineLocation docinntoenv_1 = new TextLineLocation();
		    docinntoenv_1.Enabled = true;
            docinntoenv_1.Length = 60.0F;
            docinntoenv_1.X = 77;
            docinntoenv_1.Y = 24.5F;
            docinnto.NormalLocation.Add(docinntoenv_1);

            FieldSpecification docogrnto = new FieldSpecification();
            docogrnto.Enabled = false;
            docogrnto.FontName = "Verdana";
            docogrnto.MaxFontHeight = 5;
            docogrnto.MinFontHeight = 3;
            docogrnto.Color = m_ColorForNumber;
            docogrnto.Name = "ОГРН получателя";
            TextLineLocation docogrntoenv_1 = new TextLineLocation();
            docogrntoenv_1.Enabled = true;
            docogrntoenv_1.Length = 60.0F;
            docogrntoenv_1.X = 77;
            docogrntoenv_1.Y = 24.5F;
            docogrnto.NormalLocation.Add(docogrntoenv_1);

            FieldSpecification docogrnfrom = new FieldSpecification();
            docogrnfrom.Enabled = false;
            docogrnfrom.FontName = "Verdana";
            docogrnfrom.MaxFontHeight = 5;
            docogrnfrom.MinFontHeight = 3;
            docogrnfrom.Color = m_ColorForNumber;
            docogrnfrom.Name = "ОГРН отправителя";
            TextLineLocation docogrnfromenv_1 = new TextLineLocation();
            docogrnfromenv_1.Enabled = true;
            docogrnfromenv_1.Length = 60.0F;
            docogrnfromenv_1.X = 77;
            docogrnfromenv_1.Y = 24.5F;
            docogrnfrom.NormalLocation.Add(docogrnfromenv_1);
		    
		    // The order of these calls becomes the field order of every normalized envelope page:
		    // NormalizeBlank rebuilds the page's list in template order. It differs from the
		    // construction order above; for example need_to_1 is added before phone, and the date
		    // field before the number and series fields.
		    page.AddField(need_to);

		    page.AddField(need_to_1);

			page.AddField(phone);

			page.AddField(postindex);

            page.AddField(post_barcode);

			page.AddField(need_from);

			page.AddField(where_from);

            page.AddField(phone_from);

			page.AddField(postfrom);

			page.AddField(numer_from);

            page.AddField(note);

            page.AddField(postoffice_where);

			page.AddField(weight);

            page.AddField(rate);

            page.AddField(notegroup);

			page.AddField(declaredp);

			page.AddField(payment);

            page.AddField(document_numbers);

            page.AddField(docnumberorg);

            page.AddField(docbankorg);

            page.AddField(docbikorg);

            page.AddField(doccross);

            page.AddField(docrccorg);

            page.AddField(docnumber);

            page.AddField(docbank);

            page.AddField(docbik);

            page.AddField(doccrossto);

            page.AddField(doccto);

            page.AddField(docdatefrom);

            page.AddField(docnumfrom);

            page.AddField(docserfrom);

            page.AddField(docwherefrom);

            page.AddField(docdateto);

            page.AddField(docnumto);

            page.AddField(docserto);

            page.AddField(docwhereto);

            page.AddField(docinnorg);

            page.AddField(docinnto);

            page.AddField(docogrnfrom);

		    page.AddField(docogrnto);

            // Seven more fields come from CreateSpecification on separate link types and are
            // appended after the local fields. NormalizeBlank matches them by whatever Name those
            // calls assign, like the fields built here. This envelope page adds them; the notice
            // page does not.
            page.AddField(ToStreetLink.CreateSpecification());

            page.AddField(ToCorpsLink.CreateSpecification());

            page.AddField(ToBuildingLink.CreateSpecification());

            page.AddField(ToFlatLink.CreateSpecification());

            page.AddField(ToCityLink.CreateSpecification());

            page.AddField(ToHouseNoLink.CreateSpecification());

            page.AddField(ToStateLink.CreateSpecification());

			return page;
		}

		/// <summary>
		/// Returns a new notice page on each call, with its own coordinates. Most Name values match
		/// the envelope's, but the address-block names here begin with a capital letter.
		/// NormalizeBlank compares names exactly, and only against the template of the blank's own
		/// type, so each spelling must stay consistent within its own page. Fields are added in two
		/// batches: eight right after construction, the rest at the end.
		/// </summary>
		public static PageSpecification GetNotifyPage()
		{
			PageSpecification page = new PageSpecification();

            FieldSpecification need_to = new FieldSpecification();
            need_to.Enabled = true;
            need_to.FontName = "Verdana";
            need_to.MaxFontHeight = 5;
            need_to.MinFontHeight = 3;
            need_to.Bold = true;
            need_to.Color = Color.FromArgb(0x00, 0x00, 0xff);
            need_to.Name = "Строки «Кому»";
            // Both enabled lines end at 134: 82 + 52 and 73 + 61. Rows are 7 apart here (37.9,
            // 44.9) instead of 6.5 on the envelope.
            TextLineLocation toenv_1 = new TextLineLocation();
            toenv_1.Enabled = true;
            toenv_1.Length = 52.0F;
            toenv_1.X = 82.0F;
            toenv_1.Y = 37.9F;
            need_to.NormalLocation.Add(toenv_1);
            TextLineLocation toenv_2 = new TextLineLocation();
            toenv_2.Enabled = true;
            toenv_2.Length = 61.0F;
            toenv_2.X = 73.0F;
            toenv_2.Y = 44.9F;
            need_to.NormalLocation.Add(toenv_2);
            // Entries 2 and 3 are left-side rows at X = 10 on the same two Y values. They do not
            // set Enabled, as on the envelope.
            TextLineLocation toenv_1v = new TextLineLocation();
            toenv_1v.Length = 60;
            toenv_1v.X = 10;
            toenv_1v.Y = 37.9F;
            need_to.NormalLocation.Add(toenv_1v);
            TextLineLocation toenv_2v = new TextLineLocation();
            toenv_2v.Length = 60;
            toenv_2v.X = 10;
            toenv_2v.Y = 44.9F;
            need_to.NormalLocation.Add(toenv_2v);
            // The extra row sits 7 above the first, at Y 30.9.
            TextLineLocation toenv_3 = new TextLineLocation();
            toenv_3.Enabled = true;
            toenv_3.Length = 61.0F;
            toenv_3.X = 73.0F;
            toenv_3.Y = 30.9F;
            need_to.ExtraLocation.Add(toenv_3);

            // Bold is set false explicitly here. Envelope fields never set it, so they keep the
            // property's default. The row at 51.9 continues the 7-unit spacing after 44.9 and ends
            // at 134 like the rows above.
            FieldSpecification phone = new FieldSpecification();
            phone.Enabled = true;
            phone.FontName = "Verdana";
            phone.MaxFontHeight = 5;
            phone.MinFontHeight = 3;
            phone.Bold = false;
            phone.Color = Color.FromArgb(0x00, 0x64, 0xff);
            phone.Name = "Телефон получателя";
            TextLineLocation tophone = new TextLineLocation();
            tophone.Enabled = true;
            tophone.Length = 61.0F;
            tophone.X = 73.0F;
            tophone.Y = 51.9F;
            phone.NormalLocation.Add(tophone);

            // Three enabled rows at Y 58.9, 65.9 and 72.9, each ending at 134 (84 + 50, then 73 +
            // 61 twice). Normal entry 3 is the left-side to_4v, which never sets Enabled. Here,
            // padding a stored three-line field adds that left-side row, whereas on the envelope
            // entry 3 is an enabled fourth row on the right.
            FieldSpecification need_to_1 = new FieldSpecification();
            need_to_1.Enabled = true;
            need_to_1.FontName = "Verdana";
            need_to_1.MaxFontHeight = 5;
            need_to_1.MinFontHeight = 3;
            need_to_1.Color = Color.FromArgb(0x00, 0xc0, 0xff);
            need_to_1.Name = "Строки «Куда»";
            TextLineLocation to_1 = new TextLineLocation();
            to_1.Enabled = true;
            to_1.Length = 50.0F;
            to_1.X = 84.0F;
            to_1.Y = 58.9F;
            need_to_1.NormalLocation.Add(to_1);
            TextLineLocation to_2 = new TextLineLocation();
            to_2.Enabled = true;
            to_2.Length = 61.0F;
            to_2.X = 73.0F;
            to_2.Y = 65.9F;
            need_to_1.NormalLocation.Add(to_2);
            TextLineLocation to_3 = new TextLineLocation();
            to_3.Enabled = true;
            to_3.Length = 61.0F;
            to_3.X = 73.0F;
            to_3.Y = 72.9F;
            need_to_1.NormalLocation.Add(to_3);
            TextLineLocation to_4v = new TextLineLocation();
            to_4v.Length = 60;
            to_4v.X = 10;
            to_4v.Y = 72.9F;
            need_to_1.NormalLocation.Add(to_4v);

            // Extra row at X = 10 on the Y of to_1, 58.9.
            TextLineLocation to_3v = new TextLineLocation();
            to_3v.Length = 60;
            to_3v.X = 10;
            to_3v.Y = 58.9F;
            need_to_1.ExtraLocation.Add(to_3v);

            // Fixed height 4, since min equals max. The line spans 73 to 99.5 at Y 78, just below
            // the last address row.
            FieldSpecification postindex = new FieldSpecification();
            postindex.Enabled = true;
            postindex.FontName = "Verdana";
            postindex.MaxFontHeight = 4;
            postindex.MinFontHeight = 4;
            postindex.Color = Color.FromArgb(0xcc, 0x33, 0xcc);
            postindex.Name = "Индекс места назначения";
            TextLineLocation indexto = new TextLineLocation();
            indexto.Enabled = true;
            indexto.Length = 26.5F;
            indexto.X = 73;
            indexto.Y = 78;
            postindex.NormalLocation.Add(indexto);

            // Same type, color and fixed height 11 as the envelope barcode. Here it is placed near
            // the top left, spanning 11.67 to 64.17 at Y 27.9.
            PostIndexSpecification post_barcode = new PostIndexSpecification();
            post_barcode.Enabled = true;
            post_barcode.FontName = "Verdana";
            post_barcode.MaxFontHeight = 11;
            post_barcode.MinFontHeight = 11;
            post_barcode.Color = m_ColorForPostIndex;
            post_barcode.Name = "Индекс назначения для машинной обработки";
            TextLineLocation post = new TextLineLocation();
            post.Enabled = true;
            post.Length = 52.5F;
            post.X = 11.67F;
            post.Y = 27.9F;
            post_barcode.NormalLocation.Add(post);

            // Spans 18.36 to 42.66 (18.36 + 24.30) at Y 92.34. The note line notenv_1 starts at
            // 43.7 on the same row.
            FieldSpecification numer_from = new FieldSpecification();
            numer_from.Enabled = true;
            numer_from.FontName = "Verdana";
            numer_from.MaxFontHeight = 5;
            numer_from.MinFontHeight = 3;
            numer_from.Color = m_ColorForNumber;
            numer_from.Name = "Исходящий номер";
            TextLineLocation numer = new TextLineLocation();
            numer.Enabled = true;
            numer.Length = 24.30F;
            numer.X = 18.36F;
            numer.Y = 92.34F;
            numer_from.NormalLocation.Add(numer);

            // Normal entries in insertion order are notenv_1v, notenv_1, notenv_2 and notenv_3.
            // Index 0 is the one named with the v suffix, and that index order is what padding
            // uses. notenv_2 ends at 72.42 + 31.56 = 103.98, and notenv_3 ends at 18.36 + 85.62 =
            // 103.98, so the bottom row lines up with the right end of the row above.
            FieldSpecification note = new FieldSpecification();
            note.Enabled = true;
            note.FontName = "Verdana";
            note.MaxFontHeight = 5;
            note.MinFontHeight = 3;
            note.Color = m_ColorForNote;
            note.Name = "Отметки отправителя";
            // Placed at X 18.5, Y 86.7, the same spot as the disabled line of postrank further
            // down.
            TextLineLocation notenv_1v = new TextLineLocation();
            notenv_1v.Enabled = true;
            notenv_1v.Length = 52.5F;
            notenv_1v.X = 18.5F;
            notenv_1v.Y = 86.7F;
            note.NormalLocation.Add(notenv_1v);

            TextLineLocation notenv_1 = new TextLineLocation();
            notenv_1.Enabled = true;
            notenv_1.Length = 27.26F;
            notenv_1.X = 43.7F;
            notenv_1.Y = 92.34F;
            note.NormalLocation.Add(notenv_1);

            TextLineLocation notenv_2 = new TextLineLocation();
            notenv_2.Enabled = true;
            notenv_2.Length = 31.56F;
            notenv_2.X = 72.42F;
            notenv_2.Y = 92.51F;
            note.NormalLocation.Add(notenv_2);

            TextLineLocation notenv_3 = new TextLineLocation();
            notenv_3.Enabled = true;
            notenv_3.Length = 85.62F;
            notenv_3.X = 18.36F;
            notenv_3.Y = 97.92F;
            note.NormalLocation.Add(notenv_3);
            // The extra row sits at Y 80.53, above notenv_1v at 86.7, and is slightly longer
            // (52.65 against 52.5).
            TextLineLocation notenv_1v2 = new TextLineLocation();
            notenv_1v2.Enabled = true;
            notenv_1v2.Length = 52.65F;
            notenv_1v2.X = 18.36F;
            notenv_1v2.Y = 80.53F;
            note.ExtraLocation.Add(notenv_1v2);

            // Here this field is disabled, not bold, uses the number color and has fixed height 6
            // at X 70, Y 5. The envelope field with the same Name is enabled, bold and blue.
            // Normalization copies only Color from the template, so a stored field keeps its own
            // Enabled and Bold.
            FieldSpecification document_numbers = new FieldSpecification();
            document_numbers.Enabled = false;
            document_numbers.FontName = "Verdana";
            document_numbers.MaxFontHeight = 6;
            document_numbers.MinFontHeight = 6;
            document_numbers.Color = m_ColorForNumber;
            document_numbers.Name = "Номера документов";
            TextLineLocation documents_1 = new TextLineLocation();
            documents_1.Enabled = true;
            documents_1.Length = 67.5F;
            documents_1.X = 70;
            documents_1.Y = 5;
            document_numbers.NormalLocation.Add(documents_1);

            // First batch: these eight fields start every normalized notice page, in this order,
            // before the fields added at the end of the method.
            page.AddField(need_to);

            page.AddField(need_to_1);

            page.AddField(phone);

            page.AddField(postindex);

            page.AddField(post_barcode);

            page.AddField(numer_from);

            page.AddField(note);

            page.AddField(document_numbers);

			// Only the first two rows enable themselves. fromenv_1 spans 54.5 to 138, and
			// fromenv_2 spans 16.5 to 138 (16.5 + 121.5), so both end at 138. Entries 2 and 3 lie
			// above them at Y 22 and 28, and the extra row is higher still at Y 16.
			FieldSpecification need_from = new FieldSpecification();
		    need_from.Enabled = true;
		    need_from.FontName = "Verdana";
		    need_from.MaxFontHeight = 5;
		    need_from.MinFontHeight = 3;
		    need_from.Color = Color.FromArgb(128, 0, 0);
		    need_from.Name = "Строки «От кого»";
			TextLineLocation fromenv_1 = new TextLineLocation();
		    fromenv_1.Enabled = true;
			fromenv_1.Length = 83.5F;
			fromenv_1.X = 54.5F;
			fromenv_1.Y = 34.9F;
			need_from.NormalLocation.Add(fromenv_1);
			TextLineLocation fromenv_2 = new TextLineLocation();
		    fromenv_2.Enabled = true;
			fromenv_2.Length = 121.5F;
			fromenv_2.X = 16.5F;
			fromenv_2.Y = 40.4F;
			need_from.NormalLocation.Add(fromenv_2);
			TextLineLocation fromenv_3 = new TextLineLocation();
			fromenv_3.Length = 83.5F;
			fromenv_3.X = 54.5F;
			fromenv_3.Y = 22.0F;
			need_from.NormalLocation.Add(fromenv_3);
			TextLineLocation fromenv_4 = new TextLineLocation();
			fromenv_4.Length = 83.5F;
			fromenv_4.X = 54.5F;
			fromenv_4.Y = 28.0F;
			need_from.NormalLocation.Add(fromenv_4);

			TextLineLocation fromenv_1v = new TextLineLocation();
			fromenv_1v.Length = 83.5F;
			fromenv_1v.X = 54.5F;
			fromenv_1v.Y = 16.0F;
			need_from.ExtraLocation.Add(fromenv_1v);

			// Its color (0x80, 0, 0) equals the (128, 0, 0) used for need_from. On the envelope,
			// phone_from uses 190 in the red channel. The line spans 64.09 to 132.22 at Y 67.34.
			FieldSpecification phone_from = new FieldSpecification();
		    phone_from.Enabled = true;
		    phone_from.FontName = "Verdana";
		    phone_from.MaxFontHeight = 5;
		    phone_from.MinFontHeight = 3;
		    phone_from.Bold = false;
		    phone_from.Color = Color.FromArgb(0x80, 0x00, 0x00);
		    phone_from.Name = "Телефон отправителя";
			TextLineLocation fromphone = new TextLineLocation();
		    fromphone.Enabled = true;
			fromphone.Length = 68.13F;
			fromphone.X = 64.09F;
			fromphone.Y = 67.34F;
			phone_from.NormalLocation.Add(fromphone);

			// whereenv_1 spans 27 to 138. The others start at 16.5 and end at 107 (16.5 + 90.5).
			// Rows sit at Y 45.9, 52.9, 61.9 and 68.9, so the gaps are 7, 9 and 7. Only the first
			// two rows set Enabled.
			FieldSpecification where_from = new FieldSpecification();
		    where_from.Enabled = true;
		    where_from.FontName = "Verdana";
		    where_from.MaxFontHeight = 5;
		    where_from.MinFontHeight = 3;
		    where_from.Color = Color.FromArgb(0xff, 0x00, 0x00);
		    where_from.Name = "Строки «Откуда»";
			TextLineLocation whereenv_1 = new TextLineLocation();
		    whereenv_1.Enabled = true;
			whereenv_1.Length = 111.0F;
			whereenv_1.X = 27.0F;
			whereenv_1.Y = 45.9F;
			where_from.NormalLocation.Add(whereenv_1);
			TextLineLocation whereenv_2 = new TextLineLocation();
		    whereenv_2.Enabled = true;
			whereenv_2.Length = 90.5F;
			whereenv_2.X = 16.5F;
			whereenv_2.Y = 52.9F;
			where_from.NormalLocation.Add(whereenv_2);
			TextLineLocation whereenv_3 = new TextLineLocation();
			whereenv_3.Length = 90.5F;
			whereenv_3.X = 16.5F;
			whereenv_3.Y = 61.9F;
			where_from.NormalLocation.Add(whereenv_3);
			TextLineLocation whereenv_4 = new TextLineLocation();
			whereenv_4.Length = 90.5F;
			whereenv_4.X = 16.5F;
			whereenv_4.Y = 68.9F;
			where_from.NormalLocation.Add(whereenv_4);

			// The extra row spans 5 to 25 on whereenv_1's row (Y 45.9). It ends just before
			// whereenv_1 starts at 27.
			TextLineLocation whereenv_1v = new TextLineLocation();
			whereenv_1v.Length = 20.0F;
			whereenv_1v.X = 5.0F;
			whereenv_1v.Y = 45.9F;
			where_from.ExtraLocation.Add(whereenv_1v);

			// Fixed height 6. The line spans 108 to 138.5 at Y 50.9, to the right of whereenv_2,
			// which ends at 107.
			FieldSpecification postfrom = new FieldSpecification();
		    postfrom.Enabled = true;
		    postfrom.FontName = "Verdana";
		    postfrom.MaxFontHeight = 6;
		    postfrom.MinFontHeight = 6;
		    postfrom.Color = Color.FromArgb(204, 51, 204);
		    postfrom.Name = "Индекс места отправления";
			TextLineLocation indexfrom = new TextLineLocation();
		    indexfrom.Enabled = true;
			indexfrom.Length = 30.5F;
			indexfrom.X = 108;
			indexfrom.Y = 50.9F;
			postfrom.NormalLocation.Add(indexfrom);

			// Disabled twice: the field and its only line are both switched off. It still joins
			// the template, so a stored notice page is matched against it and gains it, disabled,
			// if absent.
			PostIndexSpecification postrank = new PostIndexSpecification();
			postrank.Enabled = false;
			postrank.FontName = "Verdana";
			postrank.MaxFontHeight = 11;
			postrank.MinFontHeight = 11;
            postrank.Color = m_ColorForPostIndex;
		    postrank.Name = "Индекс отправителя для машинной обработки";
			TextLineLocation rank = new TextLineLocation();
		    rank.Enabled = false;
			rank.Length = 51;
			rank.X = 18.5F;
			rank.Y = 86.7F;
			postrank.NormalLocation.Add(rank);

            // Same coordinates as the envelope's postoffice_where, although the notice blank is
            // smaller (148 by 104 against 162 by 114).
            FieldSpecification postoffice_where = new FieldSpecification();
            postoffice_where.Enabled = true;
            postoffice_where.FontName = "Verdana";
            postoffice_where.MaxFontHeight = 5;
            postoffice_where.MinFontHeight = 3;
            postoffice_where.Color = m_ColorForPostOffice;
            postoffice_where.Name = "Почтампт";
            TextLineLocation postoffice_whereenv_1 = new TextLineLocation();
            postoffice_whereenv_1.Enabled = true;
            postoffice_whereenv_1.Length = 67.5F;
            postoffice_whereenv_1.X = 5;
            postoffice_whereenv_1.Y = 76.5F;
            postoffice_where.NormalLocation.Add(postoffice_whereenv_1);
            TextLineLocation postoffice_whereenv_2 = new TextLineLocation();
            postoffice_whereenv_2.Enabled = true;
            postoffice_whereenv_2.Length = 67.5F;
            postoffice_whereenv_2.X = 5;
            postoffice_whereenv_2.Y = 83;
            postoffice_where.NormalLocation.Add(postoffice_whereenv_2);

            // Carries a different Name from the envelope's notegroup, with fixed height 6 and the
            // number color, at X 70, Y 5. A stored notice field bearing the envelope name is not
            // matched by this entry.
            FieldSpecification notegroup = new FieldSpecification();
            notegroup.Enabled = true;
            notegroup.FontName = "Verdana";
            notegroup.MaxFontHeight = 6;
            notegroup.MinFontHeight = 6;
            notegroup.Color = m_ColorForNumber;
            notegroup.Name = "Номер идентификатора";
            TextLineLocation notegroupenv_1 = new TextLineLocation();
            notegroupenv_1.Enabled = true;
            notegroupenv_1.Length = 67.5F;
            notegroupenv_1.X = 70;
            notegroupenv_1.Y = 5;
            notegroup.NormalLocation.Add(notegroupenv_1);

			// The ten disabled bank-detail fields repeat the envelope definitions exactly: fixed
			// height 6, enabled line at X 70, Y 5, length 67.5.
			FieldSpecification docnumberorg = new FieldSpecification();
			docnumberorg.Enabled = false;
		    docnumberorg.FontName = "Verdana";
			docnumberorg.MaxFontHeight = 6;
			docnumberorg.MinFontHeight = 6;
            docnumberorg.Color = m_ColorForNumber;
		    docnumberorg.Name = "Расчетный счет отправителя";
			TextLineLocation docnumberorgenv_1 = new TextLineLocation();
		    docnumberorgenv_1.Enabled = true;
			docnumberorgenv_1.Length = 67.5F;
			docnumberorgenv_1.X = 70;
			docnumberorgenv_1.Y = 5;
			docnumberorg.NormalLocation.Add(docnumberorgenv_1);

			FieldSpecification docbankorg = new FieldSpecification();
			docbankorg.Enabled = false;
		    docbankorg.FontName = "Verdana";
			docbankorg.MaxFontHeight = 6;
			docbankorg.MinFontHeight = 6;
            docbankorg.Color = m_ColorForNumber;
		    docbankorg.Name = "Название банка отправителя";
			TextLineLocation docbankorgenv_1 = new TextLineLocation();
		    docbankorgenv_1.Enabled = true;
			docbankorgenv_1.Length = 67.5F;
			docbankorgenv_1.X = 70;
			docbankorgenv_1.Y = 5;
			docbankorg.NormalLocation.Add(docbankorgenv_1);

			FieldSpecification docbikorg = new FieldSpecification();
			docbikorg.Enabled = false;
		    docbikorg.FontName = "Verdana";
			docbikorg.MaxFontHeight = 6;
			docbikorg.MinFontHeight = 6;
            docbikorg.Color = m_ColorForNumber;
		    docbikorg.Name = "БИК отправителя";
			TextLineLocation docbikenv_1 = new TextLineLocation();
		    docbikenv_1.Enabled = true;
			docbikenv_1.Length = 67.5F;
			docbikenv_1.X = 70;
			docbikenv_1.Y = 5;
			docbikorg.NormalLocation.Add(docbikenv_1);

			FieldSpecification doccross = new FieldSpecification();
			doccross.Enabled = false;
		    doccross.FontName = "Verdana";
			doccross.MaxFontHeight = 6;
			doccross.MinFontHeight = 6;
            doccross.Color = m_ColorForNumber;
		    doccross.Name = "К/с отправителя";
			TextLineLocation doccrossenv_1 = new TextLineLocation();
		    doccrossenv_1.Enabled = true;
			doccrossenv_1.Length = 67.5F;
			doccrossenv_1.X = 70;
			doccrossenv_1.Y = 5;
			doccross.NormalLocation.Add(doccrossenv_1);

			FieldSpecification docrccorg = new FieldSpecification();
			docrccorg.Enabled = false;
		    docrccorg.FontName = "Verdana";
			docrccorg.MaxFontHeight = 6;
			docrccorg.MinFontHeight = 6;
            docrccorg.Color = m_ColorForNumber;
		    docrccorg.Name = "Название РКЦ отправителя";
			TextLineLocation docrccorgenv_1 = new TextLineLocation();
		    docrccorgenv_1.Enabled = true;
			docrccorgenv_1.Length = 67.5F;
			docrccorgenv_1.X = 70;
			docrccorgenv_1.Y = 5;
			docrccorg.NormalLocation.Add(docrccorgenv_1);

			FieldSpecification docnumber = new FieldSpecification();
			docnumber.Enabled = false;
		    docnumber.FontName = "Verdana";
			docnumber.MaxFontHeight = 6;
			docnumber.MinFontHeight = 6;
            docnumber.Color = m_ColorForNumber;
		    docnumber.Name = "Расчетный счет получателя";
			TextLineLocation numberenv_1 = new TextLineLocation();
		    numberenv_1.Enabled = true;
			numberenv_1.Length = 67.5F;
			numberenv_1.X = 70;
			numberenv_1.Y = 5;
			docnumber.NormalLocation.Add(numberenv_1);

			FieldSpecification docbank = new FieldSpecification();
			docbank.Enabled = false;
		    docbank.FontName = "Verdana";
			docbank.MaxFontHeight = 6;
			docbank.MinFontHeight = 6;
            docbank.Color = m_ColorForNumber;
		    docbank.Name = "Название банка получателя";
			TextLineLocation docbankenv_1 = new TextLineLocation();
		    docbankenv_1.Enabled = true;
			docbankenv_1.Length = 67.5F;
			docbankenv_1.X = 70;
			docbankenv_1.Y = 5;
			docbank.NormalLocation.Add(docbankenv_1);

			FieldSpecification docbik = new FieldSpecification();
			docbik.Enabled = false;
		    docbik.FontName = "Verdana";
			docbik.MaxFontHeight = 6;
			docbik.MinFontHeight = 6;
            docbik.Color = m_ColorForNumber;
		    docbik.Name = "БИК получателя";
			TextLineLocation docbikenv_2 = new TextLineLocation();
		    docbikenv_2.Enabled = true;
			docbikenv_2.Length = 67.5F;
			docbikenv_2.X = 70;
			docbikenv_2.Y = 5;
			docbik.NormalLocation.Add(docbikenv_2);

			FieldSpecification doccrossto = new FieldSpecification();
			doccrossto.Enabled = false;
		    doccrossto.FontName = "Verdana";
			doccrossto.MaxFontHeight = 6;
			doccrossto.MinFontHeight = 6;
            doccrossto.Color = m_ColorForNumber;
		    doccrossto.Name = "К/с получателя";
			TextLineLocation doccrosstoenv_1 = new TextLineLocation();
		    doccrosstoenv_1.Enabled = true;
			doccrosstoenv_1.Length = 67.5F;
			doccrosstoenv_1.X = 70;
			doccrosstoenv_1.Y = 5;
			doccrossto.NormalLocation.Add(doccrosstoenv_1);

			FieldSpecification doccto = new FieldSpecification();
			doccto.Enabled = false;
		    doccto.FontName = "Verdana";
			doccto.MaxFontHeight = 6;
			doccto.MinFontHeight = 6;
            doccto.Color = m_ColorForNumber;
		    doccto.Name = "Название РКЦ получателя";
			TextLineLocation docctoenv_1 = new TextLineLocation();
		    docctoenv_1.Enabled = true;
			docctoenv_1.Length = 67.5F;
			docctoenv_1.X = 70;
			docctoenv_1.Y = 5;
			doccto.NormalLocation.Add(docctoenv_1);

            // Disabled on the notice but enabled on the envelope, with the same coordinates.
            // Normalization keeps a stored field's own Enabled, so this affects only pages that
            // lacked the field.
            FieldSpecification weight = new FieldSpecification();
            weight.Enabled = false;
            weight.FontName = "Verdana";
            weight.MaxFontHeight = 5;
            weight.MinFontHeight = 3;
            weight.Color = m_ColorForNumber;
            weight.Name = "Вес";
            TextLineLocation weightenv_1 = new TextLineLocation();
            weightenv_1.Enabled = true;
            weightenv_1.Length = 20;
            weightenv_1.X = 84;
            weightenv_1.Y = 11.5F;
            weight.NormalLocation.Add(weightenv_1);

            // The variable names here differ from the envelope's, but the Name values do not.
            // notegrp carries the same Name as envelope rate, grnto as declaredp and grnfrom as
            // payment. Matching uses only Name, so these pair with stored fields saved under those
            // names.
            FieldSpecification notegrp = new FieldSpecification();
            notegrp.Enabled = false;
            notegrp.FontName = "Verdana";
            notegrp.MaxFontHeight = 5;
            notegrp.MinFontHeight = 3;
            notegrp.Color = m_ColorForNumber;
            notegrp.Name = "Плата за пересылку";
            TextLineLocation notegrpenv_1 = new TextLineLocation();
            notegrpenv_1.Enabled = true;
            notegrpenv_1.Length = 20;
            notegrpenv_1.X = 110;
            notegrpenv_1.Y = 11.5F;
            notegrp.NormalLocation.Add(notegrpenv_1);

			FieldSpecification grnto = new FieldSpecification();
			grnto.Enabled = false;
		    grnto.FontName = "Verdana";
			grnto.MaxFontHeight = 5;
			grnto.MinFontHeight = 3;
            grnto.Color = m_ColorForNumber;
		    grnto.Name = "Сумма объявленной ценности";
			TextLineLocation grntoenv_1 = new TextLineLocation();
		    grntoenv_1.Enabled = true;
			grntoenv_1.Length = 60.0F;
			grntoenv_1.X = 77;
			grntoenv_1.Y = 18F;
			grnto.NormalLocation.Add(grntoenv_1);

			FieldSpecification grnfrom = new FieldSpecification();
			grnfrom.Enabled = false;
		    grnfrom.FontName = "Verdana";
			grnfrom.MaxFontHeight = 5;
			grnfrom.MinFontHeight = 3;
            grnfrom.Color = m_ColorForNumber;
		    grnfrom.Name = "Сумма наложенного платежа";
			TextLineLocation grnfromenv_1 = new TextLineLocation();
		    grnfromenv_1.Enabled = true;
			grnfromenv_1.Length = 60.0F;
			grnfromenv_1.X = 77;
			grnfromenv_1.Y = 24.5F;
			grnfrom.NormalLocation.Add(grnfromenv_1);

			// The passport, registration-number and tax-number fields repeat the envelope
			// definitions: disabled, 3 to 5 range, enabled line at X 77, Y 24.5, length 60.
			FieldSpecification docserfrom = new FieldSpecification();
			docserfrom.Enabled = false;
		    docserfrom.FontName = "Verdana";
			docserfrom.MaxFontHeight = 5;
			docserfrom.MinFontHeight = 3;
            docserfrom.Color = m_ColorForNumber;
		    docserfrom.Name = "Серия паспорта отправителя";
			TextLineLocation docserfromenv_1 = new TextLineLocation();
		    docserfromenv_1.Enabled = true;
			docserfromenv_1.Length = 60.0F;
			docserfromenv_1.X = 77;
			docserfromenv_1.Y = 24.5F;
			docserfrom.NormalLocation.Add(docserfromenv_1);

			FieldSpecification docnumfrom = new FieldSpecification();
			docnumfrom.Enabled = false;
		    docnumfrom.FontName = "Verdana";
			docnumfrom.MaxFontHeight = 5;
			docnumfrom.MinFontHeight = 3;
            docnumfrom.Color = m_ColorForNumber;
		    docnumfrom.Name = "Номер паспорта отправителя";
			TextLineLocation docnumfromenv_1 = new TextLineLocation();
		    docnumfromenv_1.Enabled = true;
			docnumfromenv_1.Length = 60.0F;
			docnumfromenv_1.X = 77;
			docnumfromenv_1.Y = 24.5F;
			docnumfrom.NormalLocation.Add(docnumfromenv_1);

			FieldSpecification docdatefrom = new FieldSpecification();
			docdatefrom.Enabled = false;
		    docdatefrom.FontName = "Verdana";
			docdatefrom.MaxFontHeight = 5;
			docdatefrom.MinFontHeight = 3;
            docdatefrom.Color = m_ColorForNumber;
		    docdatefrom.Name = "Дата выдачи паспорта отправителя";
			TextLineLocation docdatefromenv_1 = new TextLineLocation();
		    docdatefromenv_1.Enabled = true;
			docdatefromenv_1.Length = 60.0F;
			docdatefromenv_1.X = 77;
			docdatefromenv_1.Y = 24.5F;
			docdatefrom.NormalLocation.Add(docdatefromenv_1);

			FieldSpecification docwherefrom = new FieldSpecification();
			docwherefrom.Enabled = false;
		    docwherefrom.FontName = "Verdana";
			docwherefrom.MaxFontHeight = 5;
			docwherefrom.MinFontHeight = 3;
            docwherefrom.Color = m_ColorForNumber;
		    docwherefrom.Name = "Где выдан паспорт отправителя";
			TextLineLocation docwherefromenv_1 = new TextLineLocation();
		    docwherefromenv_1.Enabled = true;
			docwherefromenv_1.Length = 60.0F;
			docwherefromenv_1.X = 77;
			docwherefromenv_1.Y = 24.5F;
			docwherefrom.NormalLocation.Add(docwherefromenv_1);

			FieldSpecification docserto = new FieldSpecification();
			docserto.Enabled = false;
		    docserto.FontName = "Verdana";
			docserto.MaxFontHeight = 5;
			docserto.MinFontHeight = 3;
            docserto.Color = m_ColorForNumber;
		    docserto.Name = "Серия паспорта получателя";
			TextLineLocation docsertoenv_1 = new TextLineLocation();
		    docsertoenv_1.Enabled = true;
			docsertoenv_1.Length = 60.0F;
			docsertoenv_1.X = 77;
			docsertoenv_1.Y = 24.5F;
			docserto.NormalLocation.Add(docsertoenv_1);

			FieldSpecification docnumto = new FieldSpecification();
			docnumto.Enabled = false;
		    docnumto.FontName = "Verdana";
			docnumto.MaxFontHeight = 5;
			docnumto.MinFontHeight = 3;
            docnumto.Color = m_ColorForNumber;
		    docnumto.Name = "Номер паспорта получателя";
			TextLineLocation docnumtoenv_1 = new TextLineLocation();
		    docnumtoenv_1.Enabled = true;
			docnumtoenv_1.Length = 60.0F;
			docnumtoenv_1.X = 77;
			docnumtoenv_1.Y = 24.5F;
			docnumto.NormalLocation.Add(docnumtoenv_1);

			FieldSpecification docdateto = new FieldSpecification();
			docdateto.Enabled = false;
		    docdateto.FontName = "Verdana";
			docdateto.MaxFontHeight = 5;
			docdateto.MinFontHeight = 3;
            docdateto.Color = m_ColorForNumber;
		    docdateto.Name = "Дата выдачи паспорта получателя";
			TextLineLocation docdatetoenv_1 = new TextLineLocation();
		    docdatetoenv_1.Enabled = true;
			docdatetoenv_1.Length = 60.0F;
			docdatetoenv_1.X = 77;
			docdatetoenv_1.Y = 24.5F;
			docdateto.NormalLocation.Add(docdatetoenv_1);

			FieldSpecification docwhereto = new FieldSpecification();
			docwhereto.Enabled = false;
		    docwhereto.FontName = "Verdana";
			docwhereto.MaxFontHeight = 5;
			docwhereto.MinFontHeight = 3;
            docwhereto.Color = m_ColorForNumber;
		    docwhereto.Name = "Где выдан паспорт получателя";
			TextLineLocation docwheretoenv_1 = new TextLineLocation();
		    docwheretoenv_1.Enabled = true;
			docwheretoenv_1.Length = 60.0F;
			docwheretoenv_1.X = 77;
			docwheretoenv_1.Y = 24.5F;
			docwhereto.NormalLocation.Add(docwheretoenv_1);

			FieldSpecification docogrnto = new FieldSpecification();
			docogrnto.Enabled = false;
		    docogrnto.FontName = "Verdana";
			docogrnto.MaxFontHeight = 5;
			docogrnto.MinFontHeight = 3;
            docogrnto.Color = m_ColorForNumber;
		    docogrnto.Name = "ОГРН получателя";
			TextLineLocation docogrntoenv_1 = new TextLineLocation();
		    docogrntoenv_1.Enabled = true;
			docogrntoenv_1.Length = 60.0F;
			docogrntoenv_1.X = 77;
			docogrntoenv_1.Y = 24.5F;
			docogrnto.NormalLocation.Add(docogrntoenv_1);

			FieldSpecification docogrnfrom = new FieldSpecification();
			docogrnfrom.Enabled = false;
		    docogrnfrom.FontName = "Verdana";
			docogrnfrom.MaxFontHeight = 5;
			docogrnfrom.MinFontHeight = 3;
            docogrnfrom.Color = m_ColorForNumber;
		    docogrnfrom.Name = "ОГРН отправителя";
			TextLineLocation docogrnfromenv_1 = new TextLineLocation();
		    docogrnfromenv_1.Enabled = true;
			docogrnfromenv_1.Length = 60.0F;
			docogrnfromenv_1.X = 77;
			docogrnfromenv_1.Y = 24.5F;
			docogrnfrom.NormalLocation.Add(docogrnfromenv_1);

			// Carries the same Name as the envelope's docinnorg. Here it is named docinnfrom and
			// is added before docinnto, as on the envelope.
			FieldSpecification docinnfrom = new FieldSpecification();
			docinnfrom.Enabled = false;
		    docinnfrom.FontName = "Verdana";
			docinnfrom.MaxFontHeight = 5;
			docinnfrom.MinFontHeight = 3;
            docinnfrom.Color = m_ColorForNumber;
		    docinnfrom.Name = "ИНН отправителя";
			TextLineLocation docinnfromenv_1 = new TextLineLocation();
		    docinnfromenv_1.Enabled = true;
			docinnfromenv_1.Length = 60.0F;
			docinnfromenv_1.X = 77;
			docinnfromenv_1.Y = 24.5F;
			docinnfrom.NormalLocation.Add(docinnfromenv_1);

			FieldSpecification docinnto = new FieldSpecification();
			docinnto.Enabled = false;
		    docinnto.FontName = "Verdana";
			docinnto.MaxFontHeight = 5;
			docinnto.MinFontHeight = 3;
            docinnto.Color = m_ColorForNumber;
		    docinnto.Name = "ИНН получателя";
			TextLineLocation docinntoenv_1 = new TextLineLocation();
		    docinntoenv_1.Enabled = true;
			docinntoenv_1.Length = 60.0F;
			docinntoenv_1.X = 77;
			docinntoenv_1.Y = 24.5F;
            docinnto.NormalLocation.Add(docinntoenv_1);

		    // Second batch: these fields follow the first eight in every normalized notice page,
		    // in exactly this order.
		    page.AddField(need_from);

            page.AddField(where_from);

			page.AddField(phone_from);

            page.AddField(postfrom);

            page.AddField(postrank);

			page.AddField(postoffice_where);

			page.AddField(notegroup);

            page.AddField(docnumberorg);

            page.AddField(docbankorg);

            page.AddField(docbikorg);

            page.AddField(doccross);

            page.AddField(docrccorg);

            page.AddField(docnumber);

            page.AddField(docbank);

            page.AddField(docbik);

            page.AddField(doccrossto);

            page.AddField(doccto);

            page.AddField(weight);

        	page.AddField(notegrp);

            page.AddField(grnto);

            page.AddField(grnfrom);

			page.AddField(docdatefrom);

            page.AddField(docnumfrom);

            page.AddField(docserfrom); 

            page.AddField(docwherefrom);

            page.AddField(docdateto);

            page.AddField(docnumto);

            page.AddField(docserto);

            page.AddField(docwhereto);

            page.AddField(docinnfrom);

            page.AddField(docinnto);

            page.AddField(docogrnfrom);

            page.AddField(docogrnto);
            
		    // The page now holds eight fields from the first batch followed by the second batch;
		    // nothing is shared with other calls.
		    return page;
		}

		/// <summary>
		/// Creates a Letter-type blank of width 162 and height 114 and adds count_pages envelope
		/// pages. Each page comes from its own GetEnvelopePage call, so pages share no field
		/// objects. A count of zero or less skips the loop and returns a blank with no pages.
		/// </summary>
		public static ICustomBlank BuildEnvelopeBlank(int count_pages)
		{
			CustomBlankTemplate blank = new CustomBlankTemplate();
			blank.TypeBlank = ETypeBlank.Letter;
			blank.Width = 162;
			blank.Height = 114;
			blank.Name = "Конверт";

			for(int i = 0; i < count_pages; i++) 
				blank.AddPage(GetEnvelopePage());

			return blank;
		}

		/// <summary>
		/// Creates a Notify-type blank of width 148 and height 104 with exactly two pages. The two
		/// separate GetNotifyPage calls give each page its own field objects.
		/// </summary>
		public static ICustomBlank BuildNotifyBlank()
		{
			CustomBlankTemplate blank = new CustomBlankTemplate();
			blank.TypeBlank = ETypeBlank.Notify;
			blank.Width = 148;
			blank.Height = 104;
			blank.Name = "Уведомление";
			blank.AddPage(GetNotifyPage());
			blank.AddPage(GetNotifyPage());

			return blank;
		}

        /// <summary>
        /// Pads lines with the trailing entries of normal_lines so that it has at least as many
        /// entries. Existing stored entries are neither changed nor removed. For example, with 2
        /// stored lines and 4 defaults, defaults 2 and 3 are appended, giving 4. With 5 stored and
        /// 4 defaults, nothing changes and all 5 stay.
        /// </summary>
        private static void NormalizeFields(IList lines, IList normal_lines)
        {
            int i = lines.Count;
            int normal_count = normal_lines.Count;

            // Guards the equal and longer cases: when lines already has normal_count entries or
            // more, nothing is copied.
            if(normal_count > i)
            {
                // Starts at the stored count so that only positions the stored field lacks are
                // filled, keeping each default entry at the same index it has in the template.
                for(int j = i; j < normal_count; j++)
                {
                    lines.Add(normal_lines[j]);
                }
            }
        }

        /// <summary>
        /// Linear scan returning the first field whose Name equals name under exact, case-sensitive
        /// string comparison, or null when none does. If a page held two fields with the same Name,
        /// only the first would ever be matched.
        /// </summary>
        private static IFieldSpecification FindField(IPageSpecification page, string name)
        {
            foreach(IFieldSpecification fs in page.Fields)
                if (fs.Name == name)
                    return fs;
            return null;
        }

        /// <summary>
        /// Collects the page's fields flagged IsCloned, in their current order, into a new list.
        /// NormalizeBlank reads this list before it clears page.Fields, so the flags are checked
        /// while the stored fields are still present.
        /// </summary>
        private static IList<IFieldSpecification> GetClonedField(IPageSpecification page)
        {
            IList<IFieldSpecification> result = new List<IFieldSpecification>();

            foreach (IFieldSpecification fs in page.Fields)
                if (fs.IsCloned)
                    result.Add(fs);

            return result;
        }

        /// <summary>
        /// Repairs a stored blank in place so each page carries the template's fields in template
        /// order. Missing defaults are added disabled, matched fields take default colors and
        /// padded line lists, and cloned fields are appended. Stored fields whose Name matches no
        /// template field and that are not cloned do not survive the rebuild. Pages are only
        /// revised, never added or removed, except when the blank has none.
        /// </summary>
        public static void NormalizeBlank(ICustomBlank blank)
        {
            // An empty blank gets a single envelope page, whatever its TypeBlank, and returns
            // without running the matching below.
            if (blank.Pages.Count == 0)
            {
                // Builds a full envelope blank of COUNT_PAGES pages but uses only its first page.
                ICustomBlank blank_template = BuildEnvelopeBlank(COUNT_PAGES);
                blank.Pages.Add(blank_template.Pages[0]);
                return;
            }

            // Any type other than Letter is repaired against the notice layout. Pages are paired
            // with default pages by position. Pages beyond those the default builds (COUNT_PAGES
            // for an envelope, two for a notice) are paired with a freshly built default page.
            ICustomBlank blank_tamplate = blank.TypeBlank == ETypeBlank.Letter ? BuildEnvelopeBlank(COUNT_PAGES) : BuildNotifyBlank();

            // Position of the current stored page, used to pick the template page at the same
            // index.
            int index = 0;

            // Scratch list reused for every page: filled with the page's new field order, copied
            // into page.Fields, then cleared before the next page. Without the clear at the end of
            // the loop, fields from earlier pages would pile onto later ones.
            ArrayList fields = new ArrayList();
            
            foreach (IPageSpecification page in blank.Pages)
            {
                // Example for an envelope blank with three pages: indexes 0 and 1 use the two
                // template pages, and index 2 falls past the template's count, so it gets a new
                // envelope page. A notice blank with three pages likewise gets a new notice page
                // at index 2.
                IPageSpecification normal_page = index < blank_tamplate.Pages.Count
                    ? (IPageSpecification)blank_tamplate.Pages[index]
                    : (blank.TypeBlank == ETypeBlank.Letter ? GetEnvelopePage() : GetNotifyPage());
                ++index;
                // Walks template fields rather than stored fields, which is what puts the rebuilt
                // list in template order.
                foreach (IFieldSpecification normal_field in normal_page.Fields)
                {
                    IFieldSpecification field = FindField(page, normal_field.Name);
                    if(field == null)
                    {
                        // A template field missing from the stored page is switched off before
                        // insertion, so the page gains the entry without printing it. The template
                        // object is used directly; it was built for this call and is not shared
                        // elsewhere.
                        normal_field.Enabled = false;
                        fields.Add(normal_field);
                        continue;
                    }

                    // Only Color is taken from the template. The stored field keeps its own
                    // Enabled, font settings, Bold and line positions, apart from the padding
                    // below.
                    field.Color = normal_field.Color;
                    // Both location lists are padded separately, by index, as NormalizeFields
                    // describes.
                    NormalizeFields(field.NormalLocation.Lines, normal_field.NormalLocation.Lines);
                    NormalizeFields(field.ExtraLocation.Lines, normal_field.ExtraLocation.Lines);
                    fields.Add(field);
                }

                // Cloned fields are appended after all template fields, in the order they held on
                // the stored page.
                foreach(IFieldSpecification cloned_field in GetClonedField(page))
                {
                    fields.Add(cloned_field);
                }

                // Clearing is safe only here, after FindField and GetClonedField have read every
                // stored field they need. Doing it earlier would leave nothing to match, and every
                // default would be added disabled.
                page.Fields.Clear();
                foreach(IFieldSpecification field in fields)
                {
                    page.Fields.Add(field);
                }
                // Empties the scratch list so the next page starts its rebuild from nothing.
                fields.Clear();
            }
        }
	}
}
