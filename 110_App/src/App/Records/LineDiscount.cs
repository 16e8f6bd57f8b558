/*
 * Seven empty Line subclasses that add no members. Order types each of its section arrays with one
 * of them.
 */
namespace App.Records
{
	using App.ClaimQueries;

	public class LineDiscount : Line
	{
	}

	public class LineTax : Line
	{
	}

	public class LineFee : Line
	{
	}

	public class LineCharge : Line
	{
	}

	public class LineRebate : Line
	{
	}

	public class LineCredit : Line
	{
	}

	public class LineSurcharge : Line
	{
	}
}
