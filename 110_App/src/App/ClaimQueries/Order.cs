/*
 * Splits an order into seven sections, each a wrapper around an array of one Line subclass. Header
 * holds discounts, Body taxes, Footer fees, Addenda charges, Summary rebates, Appendix credits and
 * Remarks surcharges. The array element types fix this pairing, so putting a tax line into Header
 * does not compile. All parts are plain get/set storage with null defaults, and each wrapper keeps
 * the caller's array rather than a copy.
 */
namespace App.ClaimQueries
{
	using App.Records;

	public class Order
	{
		/// <summary>
		/// Null until assigned, and the array inside may also be null or empty, so code walking
		/// Header.Lines needs two checks.
		/// </summary>
		private LineGroup headerField;

		private LineSet bodyField;

		private LineBatch footerField;

		private LinePack addendaField;

		private LineCollection summaryField;

		private LineBundle appendixField;

		private LineSeries2 remarksField;

		public LineGroup Header
		{
			get
			{
				return this.headerField;
			}
			set
			{
				this.headerField = value;
			}
		}

		public LineSet Body
		{
			get
			{
				return this.bodyField;
			}
			set
			{
				this.bodyField = value;
			}
		}

		public LineBatch Footer
		{
			get
			{
				return this.footerField;
			}
			set
			{
				this.footerField = value;
			}
		}

		public LinePack Addenda
		{
			get
			{
				return this.addendaField;
			}
			set
			{
				this.addendaField = value;
			}
		}

		public LineCollection Summary
		{
			get
			{
				return this.summaryField;
			}
			set
			{
				this.summaryField = value;
			}
		}

		public LineBundle Appendix
		{
			get
			{
				return this.appendixField;
			}
			set
			{
				this.appendixField = value;
			}
		}

		public LineSeries2 Remarks
		{
			get
			{
				return this.remarksField;
			}
			set
			{
				this.remarksField = value;
			}
		}
	}

	/// <summary>
	/// Each wrapper names its array differently (Lines, Entries, Rows, Cells, Units, Segments,
	/// Pieces), so no single property name reads them all.
	/// </summary>
	public class LineGroup
	{
		
		private LineDiscount[] linesField;

		public LineDiscount[] Lines
		{
			get
			{
				return this.linesField;
			}
			set
			{
				this.linesField = value;
			}
		}
	}

	public class LineSet
	{
		
		private LineTax[] entriesField;

		public LineTax[] Entries
		{
			get
			{
				return this.entriesField;
			}
			set
			{
				this.entriesField = value;
			}
		}
	}

	public class LineBatch
	{
		
		private LineFee[] rowsField;

		public LineFee[] Rows
		{
			get
			{
				return this.rowsField;
			}
			set
			{
				this.rowsField = value;
			}
		}
	}

	public class LinePack
	{
		
		private LineCharge[] cellsField;

		public LineCharge[] Cells
		{
			get
			{
				return this.cellsField;
			}
			set
			{
				this.cellsField = value;
			}
		}
	}

	public class LineCollection
	{
		
		private LineRebate[] unitsField;

		public LineRebate[] Units
		{
			get
			{
				return this.unitsField;
			}
			set
			{
				this.unitsField = value;
			}
		}
	}

	public class LineBundle
	{
		
		private LineCredit[] segmentsField;

		public LineCredit[] Segments
		{
			get
			{
				return this.segmentsField;
			}
			set
			{
				this.segmentsField = value;
			}
		}
	}

	public class LineSeries2
	{
		
		private LineSurcharge[] piecesField;

		public LineSurcharge[] Pieces
		{
			get
			{
				return this.piecesField;
			}
			set
			{
				this.piecesField = value;
			}
		}
	}
}
