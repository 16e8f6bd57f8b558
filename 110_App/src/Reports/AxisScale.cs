/*
 * Supports report output in three ways. AxisScale converts between chart values and pixel
 * positions and picks round step sizes. XmlHelper builds XML elements, mostly detached ones that
 * keep their given name in an attribute and hold either parsed markup or CDATA, and it logs and
 * substitutes fallback markup when parsing fails. Two calculators turn a request object into a
 * result carrying an amount and a readable formula, then serialize it as a flat XML string of
 * CDATA children. FeeCalculator works only from the request's numbers, while BenefitCalculator
 * picks a rule by the request's kind GUID, and two of its rules query repositories for ledger and
 * registry totals at a date.
 */
using System;
using System.Data;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Text;
using System.Xml;
using log4net;
using App.Data4;
using CreditorRegistry;
using App.CreditorDemands;
using DataAccess;
using AmaCore;
using App.Resources;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace Reports
{
	/// <summary>
	/// Maps between a value range and a pixel span in which pixel numbers fall as values rise,
	/// because ToPixel subtracts the scaled offset from the origin.
	/// </summary>
	internal sealed class AxisScale
	{
		/// <summary>
		/// Pixel position that minValue maps to.
		/// </summary>
		private int pixelOrigin;

		/// <summary>
		/// Pixel span that covers minValue to maxValue; ToValue returns 0 when it is zero or
		/// negative.
		/// </summary>
		private int pixelLength;

		private double minValue;

		private double maxValue;

		public AxisScale(int origin, int length, double min, double max)
		{
			pixelOrigin = origin;
			pixelLength = length;
			minValue = min;
			maxValue = max;
		}

		/// <summary>
		/// Scales the offset from minValue by pixels per unit and subtracts it from the origin.
		/// Example: origin 400, length 300, range 0..100, value 50 gives 400 - 50 * 3 = 250.
		/// Ceiling rounds a partial pixel up, and the checked cast throws OverflowException if the
		/// result leaves the int range.
		/// </summary>
		public int ToPixel(double value)
		{
			int result;
			// A zero-width range would divide by zero, so every value then maps to the origin.
			if (maxValue != minValue)
			{
				result = checked((int)Math.Ceiling(pixelOrigin - (value - minValue) * (pixelLength / (maxValue - minValue))));
			}
			else
			{
				result = pixelOrigin;
			}
			return result;
		}

		/// <summary>
		/// Converts a pixel distance, not a position, into a value distance, so the origin plays no
		/// part. Example: length 300 and range 0..100 turn 60 pixels into 20.
		/// </summary>
		public double ToValue(int pixels)
		{
			double result;
			if (pixelLength > 0)
			{
				result = pixels * (maxValue - minValue) / pixelLength;
			}
			else
			{
				result = 0.0;
			}
			return result;
		}

		/// <summary>
		/// Returns a round step no smaller than the value covered by the given pixels, in the form
		/// power * steps / scale with power at least 10 and steps at most 10. Example: 37 gives
		/// power 10 and steps 4, so 40; 250 needs power 100 and steps 3, so 300.
		/// </summary>
		public double CeilingStep(int pixels)
		{
			double value = ToValue(pixels);
			int scale = 1;
			double result;
			// Zero or a negative value would never reach 1 in the scaling loop below, so it
			// returns 0 instead.
			if (value <= 0.0)
			{
				result = 0.0;
			}
			else
			{
				// Shifts values below 1 up by powers of ten and records the shift in scale, so the
				// step search works on a value of at least 1. Example: 0.037 becomes 3.7 with
				// scale 100, steps 1 at power 10, and the result is 10 / 100 = 0.1. The checked
				// multiply throws once scale passes the int range, which takes values around 1e-10
				// or smaller.
				while (value < 1.0)
				{
					value *= 10.0;
					scale = checked(scale * 10);
				}
				long power = 1L;
				long steps;
				// Tries powers 10, 100, 1000 and so on until the value fits in at most ten whole
				// steps of that power; 1000 stops at power 100 with exactly 10 steps.
				do
				{
					power = checked(power * 10L);
					steps = checked((long)Math.Ceiling(value / power));
				}
				while (steps > 10L);
				result = (double)checked(power * steps) / (double)scale;
			}
			return result;
		}
	}

	/// <summary>
	/// Holds four GUIDs whose fields are internal, so callers outside the assembly fill them
	/// through Create, which returns a new value with all four set.
	/// </summary>
	[ComVisible(true)]
	public struct ComIdentifiers
	{
		internal Guid ClassId;

		internal Guid InterfaceId;

		internal Guid EventsId;

		internal Guid TypeLibId;

		public static ComIdentifiers Create(Guid classId, Guid interfaceId, Guid eventsId, Guid typeLibId)
		{
			ComIdentifiers result = default(ComIdentifiers);
			result.ClassId = classId;
			result.InterfaceId = interfaceId;
			result.EventsId = eventsId;
			result.TypeLibId = typeLibId;
			return result;
		}
	}

	/// <summary>
	/// Static helpers for building report XML. Most create methods apply one string replacement to
	/// the element name before CreateElement and store the unreplaced name in an attribute named by
	/// StringTable.Ks, so the name survives any change the replacement makes.
	/// </summary>
	[StandardModule]
	[ComVisible(true)]
	public sealed class XmlHelper
	{
		/// <summary>
		/// Shared by the create methods that swallow parse errors, so failing content is recorded
		/// instead of stopping the report.
		/// </summary>
		private static ILog log;

		static XmlHelper()
		{
			log = LogManager.GetLogger(typeof(XmlHelper));
		}

		/// <summary>
		/// Uses name as given, without the replacement the other methods apply. With asXml the
		/// value is parsed as markup, and a malformed fragment throws to the caller; otherwise
		/// InnerText escapes it. parent must belong to doc, because a node created by one
		/// XmlDocument cannot be appended into another.
		/// </summary>
		public static void AppendElement(XmlDocument doc, XmlElement parent, string name, string value, [Optional][DefaultParameterValue(false)] bool asXml)
		{
			XmlElement xmlElement = doc.CreateElement(name);
			if (asXml)
			{
				xmlElement.InnerXml = value;
			}
			else
			{
				xmlElement.InnerText = value;
			}
			parent.AppendChild(xmlElement);
		}

		/// <summary>
		/// Returns a detached element for the caller to append. Unlike CreateValueNode it does not
		/// catch parse failures, so malformed value throws XmlException.
		/// </summary>
		internal static XmlNode CreateXmlNode(ref XmlDocument doc, string name, string value)
		{
			XmlElement xmlElement = (doc.CreateElement(name.Replace(StringTable.BJ(), StringTable.bnA())));
			// The attribute is created empty and then found again by the same name to set its text
			// to the unreplaced name.
			xmlElement.Attributes.Append(doc.CreateAttribute(StringTable.Ks()));
			xmlElement.Attributes[StringTable.Ks()].InnerText = name;
			xmlElement.InnerXml = value;
			return xmlElement;
		}

		/// <summary>
		/// Wraps the value in CDATA so markup characters stay literal text. Before that, one
		/// substring of the value is replaced by another, as on every CDATA path in this class.
		/// </summary>
		internal static XmlNode CreateCDataNode(ref XmlDocument doc, string name, string value)
		{
			XmlElement xmlElement = (doc.CreateElement(name.Replace(StringTable.BJ(), StringTable.bnA())));
			xmlElement.Attributes.Append(doc.CreateAttribute(StringTable.Ks()));
			xmlElement.Attributes[StringTable.Ks()].InnerText = name;
			xmlElement.AppendChild(doc.CreateCDataSection(value.Replace(StringTable.bLA(), StringTable.bLa())));
			return xmlElement;
		}

		/// <summary>
		/// Builds the name from entry.a, the separator returned by StringTable.BJ, and entry.B,
		/// then replaces the separator for the element name. An enabled entry's content goes into
		/// CDATA. Otherwise the content is parsed as markup, and a parse failure falls back to the
		/// markup from StringTable.bna, with the entry identifier and the raw content logged, so
		/// one bad entry does not stop the document.
		/// </summary>
		internal static XmlNode CreateEntryElement(ref XmlDocument doc, InternalDataSet.FlagRow2 entry)
		{
			string text = entry.a + StringTable.BJ() + entry.B;
			XmlNode xmlNode = (doc.CreateElement(text.Replace(StringTable.BJ(), StringTable.bnA())));
			xmlNode.Attributes.Append(doc.CreateAttribute(StringTable.Ks()));
			xmlNode.Attributes[StringTable.Ks()].InnerText = entry.a + StringTable.BJ() + entry.B;
			if (entry.IsEnabled)
			{
				xmlNode.AppendChild(doc.CreateCDataSection(entry.c.Replace(StringTable.bLA(), StringTable.bLa())));
			}
			else
			{
				try
				{
					xmlNode.InnerXml = entry.c;
				}
				catch (Exception ex)
				{
					// Sets and then clears the Visual Basic error state around the handling, so
					// Err does not keep this exception after recovery.
					ProjectData.SetProjectError(ex);
					xmlNode.InnerXml = StringTable.bna();
					log.Error(StringTable.bnB(), ex);
					log.ErrorFormat(StringTable.bnb(), entry.Identifier, entry.c);
					ProjectData.ClearProjectError();
				}
			}
			return xmlNode;
		}

		/// <summary>
		/// Chooses one of three treatments for entry.c. Content containing the bkP string, or an
		/// entry whose B equals bnC, goes into CDATA. Otherwise content that contains neither the
		/// bnc nor the bnD string and does not parse is escaped and then has one further
		/// replacement applied, and all other content is assigned as it is. Any failure is caught
		/// and falls back to the bna markup.
		/// </summary>
		internal static XmlNode CreateSafeEntryElement(ref XmlDocument doc, InternalDataSet.FlagRow2 entry)
		{
			string text = entry.a + StringTable.BJ() + entry.B;
			XmlNode xmlNode = (doc.CreateElement(text.Replace(StringTable.BJ(), StringTable.bnA())));
			xmlNode.Attributes.Append(doc.CreateAttribute(StringTable.Ks()));
			xmlNode.Attributes[StringTable.Ks()].InnerText = entry.a + StringTable.BJ() + entry.B;
			// Starts empty so the error log still has a value when the failure happens before
			// text2 is assigned, as on the CDATA path.
			string text2 = string.Empty;
			try
			{
				// CompareString with false makes a binary, case-sensitive comparison, so bnC must
				// match B exactly.
				if (entry.c.IndexOf(StringTable.bkP()) != -1 || Operators.CompareString(entry.B, StringTable.bnC(), false) == 0)
				{
					xmlNode.AppendChild(doc.CreateCDataSection(entry.c.Replace(StringTable.bLA(), StringTable.bLa())));
				}
				else
				{
					// The single & evaluates all three operands, so IsWellFormedXml parses the
					// content even when an earlier check has already failed.
					if (entry.c.IndexOf(StringTable.bnc()) == -1 & entry.c.IndexOf(StringTable.bnD()) == -1 & !IsWellFormedXml(entry.c))
					{
						text2 = (EscapeText(entry.c).Replace(StringTable.CachedString745(), StringTable.Vj()));
					}
					else
					{
						text2 = entry.c;
					}
					xmlNode.InnerXml = text2;
				}
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				xmlNode.InnerXml = StringTable.bna();
				log.Error(StringTable.bnd(), ex);
				// Logs the raw content and the text actually tried, which differ only after
				// escaping.
				log.ErrorFormat(StringTable.bnE(), entry.Identifier, entry.c, text2);
				ProjectData.ClearProjectError();
			}
			return xmlNode;
		}

		/// <summary>
		/// Follows the same steps as CreateCDataNode and returns an equivalent detached element.
		/// </summary>
		internal static XmlNode CreateCDataElement(ref XmlDocument doc, string name, string value)
		{
			XmlElement xmlElement = (doc.CreateElement(name.Replace(StringTable.BJ(), StringTable.bnA())));
			xmlElement.Attributes.Append(doc.CreateAttribute(StringTable.Ks()));
			xmlElement.Attributes[StringTable.Ks()].InnerText = name;
			xmlElement.AppendChild(doc.CreateCDataSection(value.Replace(StringTable.bLA(), StringTable.bLa())));
			return xmlElement;
		}

		/// <summary>
		/// asCData picks CDATA. Otherwise the value is parsed as markup, and a failure substitutes
		/// the bna markup and logs the name and value instead of throwing.
		/// </summary>
		internal static XmlNode CreateValueNode(ref XmlDocument doc, string name, string value, bool asCData)
		{
			XmlNode xmlNode = (doc.CreateElement(name.Replace(StringTable.BJ(), StringTable.bnA())));
			xmlNode.Attributes.Append(doc.CreateAttribute(StringTable.Ks()));
			xmlNode.Attributes[StringTable.Ks()].InnerText = name;
			if (asCData)
			{
				xmlNode.AppendChild(doc.CreateCDataSection(value.Replace(StringTable.bLA(), StringTable.bLa())));
			}
			else
			{
				try
				{
					xmlNode.InnerXml = value;
				}
				catch (Exception ex)
				{
					ProjectData.SetProjectError(ex);
					xmlNode.InnerXml = StringTable.bna();
					log.Error(StringTable.bne(), ex);
					log.ErrorFormat(StringTable.bnF(), name, value);
					ProjectData.ClearProjectError();
				}
			}
			return xmlNode;
		}

		/// <summary>
		/// Five characters are replaced with their own strings. Other control characters are
		/// dropped unless they are also whitespace that XML can hold, so tabs and line breaks
		/// survive. An empty input returns an empty string.
		/// </summary>
		internal static string EscapeText(string text)
		{
			StringBuilder stringBuilder = new StringBuilder();
			int num = text.Length - 1;
			for (int i = 0; i <= num; i = checked(i + 1))
			{
				char c = text[i];
				// Each character becomes a one-character string and is compared in binary mode
				// with five table entries in turn. The first match is replaced, and later checks
				// are skipped.
				if (Operators.CompareString(Conversions.ToString(c), StringTable.mw(), false) == 0)
				{
					stringBuilder.Append(StringTable.bnf());
				}
				else if (Operators.CompareString(Conversions.ToString(c), StringTable.adk(), false) == 0)
				{
					stringBuilder.Append(StringTable.bnG());
				}
				else if (Operators.CompareString(Conversions.ToString(c), StringTable.adL(), false) == 0)
				{
					stringBuilder.Append(StringTable.bng());
				}
				else if (Operators.CompareString(Conversions.ToString(c), StringTable.rZ(), false) == 0)
				{
					stringBuilder.Append(StringTable.bnH());
				}
				else if (Operators.CompareString(Conversions.ToString(c), StringTable.Lp(), false) == 0)
				{
					stringBuilder.Append(StringTable.bnh());
				}
				else if (!char.IsControl(c) | (char.IsWhiteSpace(c) && XmlConvert.IsXmlChar(c)))
				{
					stringBuilder.Append(c);
				}
			}
			return stringBuilder.ToString();
		}

		/// <summary>
		/// Parses into a throwaway document, so the text needs a single root element. Plain text or
		/// several sibling elements therefore count as not well formed. Only XmlException becomes
		/// false, and any other exception reaches the caller.
		/// </summary>
		internal static bool IsWellFormedXml(string text)
		{
			bool result;
			try
			{
				new XmlDocument().LoadXml(text);
				result = true;
			}
			catch (XmlException ex)
			{
				ProjectData.SetProjectError(ex);
				result = false;
				ProjectData.ClearProjectError();
			}
			return result;
		}
	}

	/// <summary>
	/// Premium is (base fee + tiered rate) * count factor * multiplier * form factor, rounded to
	/// hundreds. Example: amount 500,000,000, count 300, multiplier 1 and form b give a rate of
	/// 30,000 + 0.000065 * 200,000,000 = 43,000, and 53,000 * 1.2 * 1.1 = 69,960 rounds to 70,000.
	/// </summary>
	[ComVisible(true)]
	public class FeeCalculator
	{
		public class RateRequest
		{
			public double BaseAmount;

			public int ItemCount;

			public double Multiplier;

			public RecordHelper.FormType FormKind;

			public RateRequest(double baseAmount, int itemCount, double multiplier, RecordHelper.FormType formKind)
			{
				BaseAmount = baseAmount;
				ItemCount = itemCount;
				Multiplier = multiplier;
				FormKind = formKind;
			}
		}

		/// <summary>
		/// Factors start at 1 so that an unset factor leaves the product unchanged. Formula stays
		/// null until ApplyBaseRate sets it.
		/// </summary>
		public class RateResult
		{
			public double Rate;

			public string Formula;

			public double TierFactor;

			public double IdentityFactor;

			public double ProductFactor;

			public double Premium;

			public RateResult()
			{
				Rate = 0.0;
				TierFactor = 1.0;
				IdentityFactor = 1.0;
				ProductFactor = 1.0;
				Premium = 0.0;
			}
		}

		/// <summary>
		/// The methods below write these values as literals rather than reading the constants, so
		/// editing a constant alone changes no result.
		/// </summary>
		private const double BaseFee = 10000.0;

		private const double LowRate = 0.0001;

		private const double MidRate = 6.5E-05;

		private const double HighRate = 3E-05;

		private const double LowLimit = 300000000.0;

		private const double MidLimit = 1000000000.0;

		private const double MidBase = 30000.0;

		private const double HighBase = 75000.0;

		private const double CountFactor1 = 1.0;

		private const double CountFactor2 = 1.2;

		private const double CountFactor3 = 1.4;

		private const double CountFactor4 = 1.6;

		private const int CountLimit1 = 200;

		private const int CountLimit2 = 1500;

		private const int CountLimit3 = 10000;

		private const double FormFactorA = 1.0;

		private const double FormFactorB = 1.1;

		private const double FormFactorC = 1.2;

		private const double FormFactorD = 1.25;

		private const double DefaultFactor = 1.0;

		/// <summary>
		/// Created on first use by GetInstance; the class holds no per-call state, so every
		/// instance computes the same results.
		/// </summary>
		private static FeeCalculator instance;

		public FeeCalculator()
		{
		}

		/// <summary>
		/// Creates the instance on the first call and returns that same object afterwards; the
		/// public constructor still allows other instances.
		/// </summary>
		[SpecialName]
		public static FeeCalculator GetInstance()
		{
			if (instance == null)
			{
				instance = new FeeCalculator();
			}
			return instance;
		}

		/// <summary>
		/// Each lookup writes a different field of the result, so their order does not matter.
		/// </summary>
		private RateResult ComputeFactors(RateRequest request)
		{
			RateResult result = new RateResult();
			ApplyBaseRate(request.BaseAmount, result);
			result.TierFactor = GetCountFactor(request.ItemCount);
			result.IdentityFactor = GetMultiplierFactor(request.Multiplier);
			result.ProductFactor = GetFormFactor(request.FormKind);
			return result;
		}

		/// <summary>
		/// Three tiers with inclusive upper bounds. At 300,000,000 the first tier gives 0.0001 *
		/// 300,000,000 = 30,000, which equals the second tier's base. Negative amounts fall into
		/// the first tier. Formula spells out the same arithmetic with numbers formatted by the
		/// StringTable format strings.
		/// </summary>
		private void ApplyBaseRate(double amount, RateResult result)
		{
			if (amount <= 300000000.0)
			{
				result.Formula = 0.0001.ToString(StringTable.bnI()) + StringTable.bni() + amount.ToString(StringTable.bgZ());
				result.Rate = 0.0001 * amount;
			}
			else if (amount <= 1000000000.0)
			{
				result.Formula = 30000.0.ToString(StringTable.bgZ()) + StringTable.bnJ() + 6.5E-05.ToString(StringTable.bnI()) + StringTable.bnj() + amount.ToString(StringTable.bgZ()) + StringTable.bDy() + 300000000.0.ToString(StringTable.bgZ()) + StringTable.aB();
				result.Rate = 30000.0 + 6.5E-05 * (amount - 300000000.0);
			}
			else
			{
				result.Formula = 75000.0.ToString(StringTable.bgZ()) + StringTable.bnJ() + 3E-05.ToString(StringTable.bnI()) + StringTable.bnj() + amount.ToString(StringTable.bgZ()) + StringTable.bDy() + 1000000000.0.ToString(StringTable.bgZ()) + StringTable.aB();
				result.Rate = 75000.0 + 3E-05 * (amount - 1000000000.0);
			}
		}

		/// <summary>
		/// Upper bounds are inclusive, so 200 gives 1.0, 201 and 1500 give 1.2, 1501 and 10000 give
		/// 1.4, and anything above gives 1.6. Zero or negative counts give 1.0.
		/// </summary>
		private double GetCountFactor(int count)
		{
			double result;
			if (count <= 200)
			{
				result = 1.0;
			}
			else if (count <= 1500)
			{
				result = 1.2;
			}
			else if (count <= 10000)
			{
				result = 1.4;
			}
			else
			{
				result = 1.6;
			}
			return result;
		}

		/// <summary>
		/// Passes the multiplier through unchanged, so a zero multiplier makes the premium zero.
		/// </summary>
		private double GetMultiplierFactor(double multiplier)
		{
			return multiplier;
		}

		/// <summary>
		/// Maps the four listed form kinds to factors. Any other kind returns 0.0, which makes the
		/// premium zero after multiplication.
		/// </summary>
		private double GetFormFactor(RecordHelper.FormType formKind)
		{
			double result;
			switch (formKind)
			{
				case RecordHelper.FormType.A:
					result = 1.0;
					return result;
				case RecordHelper.FormType.b:
					result = 1.1;
					return result;
				case RecordHelper.FormType.B:
					result = 1.2;
					return result;
				case RecordHelper.FormType.a:
					result = 1.25;
					return result;
			}
			result = 0.0;
			return result;
		}

		/// <summary>
		/// Math.Round without a mode rounds halves to even, so 2,250 becomes 2,200 and 2,350
		/// becomes 2,400.
		/// </summary>
		public RateResult Calculate(RateRequest request)
		{
			RateResult result = ComputeFactors(request);
			result.Premium = (10000.0 + result.Rate) * result.TierFactor * result.IdentityFactor * result.ProductFactor;
			result.Premium = Math.Round(result.Premium / 100.0, 0) * 100.0;
			return result;
		}

		/// <summary>
		/// Writes seven CDATA children under one root, starting with the fixed base fee. Numbers
		/// use ToString with the current culture, unlike the formula text, which uses format
		/// strings. OuterXml is returned without an XML declaration.
		/// </summary>
		public string CalculateXml(RateRequest request)
		{
			RateResult result = Calculate(request);
			XmlDocument xmlDocument = new XmlDocument();
			XmlNode xmlNode = xmlDocument.AppendChild(xmlDocument.CreateElement(StringTable.bnK()));
			xmlNode.AppendChild(xmlDocument.CreateElement(StringTable.bnk())).AppendChild(xmlDocument.CreateCDataSection(10000.0.ToString()));
			xmlNode.AppendChild(xmlDocument.CreateElement(StringTable.aty())).AppendChild(xmlDocument.CreateCDataSection(result.Rate.ToString()));
			xmlNode.AppendChild(xmlDocument.CreateElement(StringTable.bnL())).AppendChild(xmlDocument.CreateCDataSection(result.Formula));
			xmlNode.AppendChild(xmlDocument.CreateElement(StringTable.bnl())).AppendChild(xmlDocument.CreateCDataSection(result.TierFactor.ToString()));
			xmlNode.AppendChild(xmlDocument.CreateElement(StringTable.bnM())).AppendChild(xmlDocument.CreateCDataSection(result.IdentityFactor.ToString()));
			xmlNode.AppendChild(xmlDocument.CreateElement(StringTable.bnm())).AppendChild(xmlDocument.CreateCDataSection(result.ProductFactor.ToString()));
			xmlNode.AppendChild(xmlDocument.CreateElement(StringTable.bnN())).AppendChild(xmlDocument.CreateCDataSection(result.Premium.ToString()));
			return xmlDocument.OuterXml;
		}
	}

	/// <summary>
	/// Computes a payment by one of three rules chosen by the request's kind GUID. A kind that
	/// matches none of them leaves the result defaults, with payment 0 and no formula.
	/// </summary>
	[ComVisible(true)]
	public class BenefitCalculator
	{
		/// <summary>
		/// The constructors set different subsets of fields, and the rest keep their defaults:
		/// Procedure null, Percentage 0, Date DateTime.MinValue. No constructor sets Date, so
		/// callers assign it when a rule needs it.
		/// </summary>
		public class BenefitRequest
		{
			public double Amount;

			public Guid KindId;

			public BankruptcyOutcome Outcome;

			public ManagerProcedureDataSet.ManagerProcedureRow Procedure;

			public double Percentage;

			public DateTime Date;

			public BenefitRequest(double amount, Guid kindId)
			{
				Amount = amount;
				KindId = kindId;
			}

			public BenefitRequest(double amount, Guid kindId, ManagerProcedureDataSet.ManagerProcedureRow procedure)
			{
				Amount = amount;
				KindId = kindId;
				Procedure = procedure;
			}

			public BenefitRequest(double amount, Guid kindId, BankruptcyOutcome outcome, ManagerProcedureDataSet.ManagerProcedureRow procedure)
			{
				Amount = amount;
				KindId = kindId;
				Outcome = outcome;
				Procedure = procedure;
			}

			/// <summary>
			/// Stores amount as a percentage of total rounded to two places; 30,000 of 120,000
			/// gives 25. A zero amount leaves 0 without dividing.
			/// </summary>
			public BenefitRequest(double amount, Guid kindId, double total)
			{
				Amount = amount;
				KindId = kindId;
				Percentage = 0.0;
				if (amount != 0.0)
				{
					Percentage = Math.Round(100.0 * amount / total, 2);
				}
			}
		}

		/// <summary>
		/// Date starts at DateTime.MinValue, which BuildXmlReport treats as no date and leaves out.
		/// </summary>
		public class BenefitResult
		{
			public double Payment;

			public string Formula;

			public double RoundedPayment;

			public double Basis;

			public double Rate;

			public DateTime Date;

			public BenefitResult()
			{
				Payment = 0.0;
				RoundedPayment = 0.0;
				Basis = 0.0;
				Rate = 0.0;
				Date = DateTime.MinValue;
			}
		}

		/// <summary>
		/// Most methods below use literal values; GetBaseAmount is the only one that reads a
		/// constant, ScaleBase4.
		/// </summary>
		private const double FirstKindBase = 30000.0;

		private const double SecondKindBase = 30000.0;

		private const double ThirdKindBase = 45000.0;

		private const double ScaleRate1 = 0.04;

		private const double ScaleRate2 = 0.02;

		private const double ScaleRate3 = 0.01;

		private const double ScaleRate4 = 0.005;

		private const double ScaleRate5 = 0.003;

		private const double ScaleRate6 = 0.002;

		private const double ScaleRate7 = 0.0001;

		private const double ScaleRate8 = 1E-05;

		private const double ShareRate75 = 0.07;

		private const double ShareRate50 = 0.06;

		private const double ShareRate25 = 0.045;

		private const double ShareRateBase = 0.03;

		private const double DeclaredRate = 0.08;

		private const double TerminatedRate = 0.03;

		private const double Threshold1 = 250000.0;

		private const double Threshold2 = 1000000.0;

		private const double Threshold3 = 3000000.0;

		private const double Threshold4 = 10000000.0;

		private const double Threshold5 = 100000000.0;

		private const double Threshold6 = 300000000.0;

		private const double Threshold7 = 1000000000.0;

		private const double ScaleBase2 = 10000.0;

		private const double ScaleBase3 = 25000.0;

		private const double ScaleBase4 = 45000.0;

		private const double ScaleBase5 = 80000.0;

		private const double ScaleBase6 = 350000.0;

		private const double ScaleBase7 = 750000.0;

		private const double ScaleBase8 = 820000.0;

		private const double ShareThreshold75 = 75.0;

		private const double ShareThreshold50 = 50.0;

		private const double ShareThreshold25 = 25.0;

		/// <summary>
		/// Lazily created by GetInstance, and like FeeCalculator it keeps no state between calls.
		/// </summary>
		private static BenefitCalculator instance;

		public BenefitCalculator()
		{
		}

		[SpecialName]
		public static BenefitCalculator GetInstance()
		{
			if (instance == null)
			{
				instance = new BenefitCalculator();
			}
			return instance;
		}

		/// <summary>
		/// Compares the kind with the GUID that RecordHelper gives each of three OwnershipType2
		/// members and runs the matching rule. An unmatched kind returns the untouched defaults.
		/// </summary>
		private BenefitResult Compute(BenefitRequest request)
		{
			BenefitResult result = new BenefitResult();
			Guid kindId = request.KindId;
			if (kindId == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.C))
			{
				ApplyAmountScale(request, result);
			}
			else if (kindId == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Primary))
			{
				ApplyShareRate(request, result);
			}
			else if (kindId == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.D))
			{
				ApplyOutcomeRate(request, result);
			}
			return result;
		}

		/// <summary>
		/// Keeps Payment exact and rounds a copy to whole units, halves to even, so 2.5 becomes 2
		/// and 3.5 becomes 4.
		/// </summary>
		public BenefitResult Evaluate(BenefitRequest request)
		{
			BenefitResult result = Compute(request);
			result.RoundedPayment = result.Payment;
			result.RoundedPayment = Math.Round(result.RoundedPayment);
			return result;
		}

		/// <summary>
		/// Every report starts with the kind's base amount, the formula and the rounded payment.
		/// Kind D adds the basis, the date if set and an empty marker element chosen by outcome.
		/// Primary adds the basis, the rate and the date if set. Kind C adds the monthly sum and
		/// both procedure dates, so it needs a non-null Procedure.
		/// </summary>
		public string BuildXmlReport(BenefitRequest request)
		{
			BenefitResult result = Evaluate(request);
			XmlDocument xmlDocument = new XmlDocument();
			XmlNode xmlNode = xmlDocument.AppendChild(xmlDocument.CreateElement(StringTable.bnK()));
			xmlNode.AppendChild(xmlDocument.CreateElement(StringTable.bnk())).AppendChild(xmlDocument.CreateCDataSection(GetBaseAmount(request).ToString()));
			xmlNode.AppendChild(xmlDocument.CreateElement(StringTable.bnn())).AppendChild(xmlDocument.CreateCDataSection(result.Formula));
			xmlNode.AppendChild(xmlDocument.CreateElement(StringTable.bnN())).AppendChild(xmlDocument.CreateCDataSection(result.RoundedPayment.ToString()));
			if (request.KindId == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.D))
			{
				xmlNode.AppendChild(xmlDocument.CreateElement(StringTable.bnO())).AppendChild(xmlDocument.CreateCDataSection(result.Basis.ToString()));
				if (DateTime.Compare(result.Date, DateTime.MinValue) != 0)
				{
					xmlNode.AppendChild(xmlDocument.CreateElement(StringTable.bno())).AppendChild(xmlDocument.CreateCDataSection(ConversionHelper.FormatDateTime(result.Date)));
				}
				if (request.Outcome == BankruptcyOutcome.Declared)
				{
					xmlNode.AppendChild(xmlDocument.CreateElement(StringTable.bnP()));
				}
				else
				{
					xmlNode.AppendChild(xmlDocument.CreateElement(StringTable.bnp()));
				}
			}
			else if (request.KindId == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Primary))
			{
				xmlNode.AppendChild(xmlDocument.CreateElement(StringTable.bnO())).AppendChild(xmlDocument.CreateCDataSection(result.Basis.ToString()));
				xmlNode.AppendChild(xmlDocument.CreateElement(StringTable.bnQ())).AppendChild(xmlDocument.CreateCDataSection(result.Rate.ToString()));
				if (DateTime.Compare(result.Date, DateTime.MinValue) != 0)
				{
					xmlNode.AppendChild(xmlDocument.CreateElement(StringTable.bno())).AppendChild(xmlDocument.CreateCDataSection(ConversionHelper.FormatDateTime(result.Date)));
				}
			}
			else if (request.KindId == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.C))
			{
				// The start date uses DateValue13 when column 36 is set and DateValue1 otherwise;
				// the end date likewise prefers DateValue8 over DateValue2.
				DateTime dateTime = request.Procedure.IsColumn36Null() ? request.Procedure.DateValue1 : request.Procedure.DateValue13;
				DateTime dateTime2 = request.Procedure.IsColumn15Null() ? request.Procedure.DateValue2 : request.Procedure.DateValue8;
				double num = SumMonthlyPay(dateTime, dateTime2);
				// The checked cast of the rounded sum feeds the plural-form choice, while the
				// number itself is formatted unrounded.
				xmlNode.AppendChild(xmlDocument.CreateElement(StringTable.bnq())).AppendChild(xmlDocument.CreateCDataSection(string.Format(StringTable.bnR(), num, TextUtils.SelectPluralForm(checked((int)Math.Round(num)), StringTable.CachedString993(), StringTable.CachedString994(), StringTable.CachedString995()))));
				xmlNode.AppendChild(xmlDocument.CreateElement(StringTable.bnr())).AppendChild(xmlDocument.CreateCDataSection(dateTime.ToShortDateString()));
				xmlNode.AppendChild(xmlDocument.CreateElement(StringTable.bnS())).AppendChild(xmlDocument.CreateCDataSection(dateTime2.ToShortDateString()));
			}
			return xmlDocument.OuterXml;
		}

		/// <summary>
		/// Sums 30,000 for each month strictly between the start and end months that the range
		/// yields. The start month is prorated from the start day to its last day: day 16 of a
		/// 30-day month gives 1,000 * 15 = 15,000. The end month is prorated for the days before
		/// the end day: day 11 of a 31-day month gives about 9,677.42. When both dates fall in one
		/// month, only the start share is used.
		/// </summary>
		private double SumMonthlyPay(DateTime start, DateTime end)
		{
			decimal d = default(decimal);
			bool flag;
			foreach (DateTime current in CommonHelpers.MonthsRange(start, end))
			{
				if (current.Year != start.Year || current.Month != start.Month)
				{
					flag = (current.Year != end.Year || current.Month != end.Month);
				}
				else
				{
					flag = false;
				}
				if (flag)
				{
					// The total is kept in decimal, but each full month is added through double
					// arithmetic.
					d = (decimal)((double)d + 30000.0);
				}
				else
				{
					decimal num;
					if (current.Year == start.Year & current.Month == start.Month)
					{
						num = (decimal)(30000.0 / (double)DateTime.DaysInMonth(current.Year, current.Month) * checked(DateTime.DaysInMonth(start.Year, start.Month) - start.Day + 1));
					}
					else
					{
						num = (decimal)(30000.0 / (double)DateTime.DaysInMonth(current.Year, current.Month) * (double)checked(end.Day - 1));
					}
					// An end month whose end day is 1 adds nothing. This test also applies when
					// the start month is the end month.
					if (current.Year != end.Year || current.Month != end.Month || end.Day != 1)
					{
						d = d + num;
					}
				}
			}
			return Convert.ToDouble(d);
		}

		/// <summary>
		/// Returns the base shown in the report's first element: 30,000 for kinds C and Primary,
		/// 45,000 for D and 0 otherwise. The payment itself does not use it.
		/// </summary>
		private double GetBaseAmount(BenefitRequest request)
		{
			Guid kindId = request.KindId;
			double result;
			if (kindId == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.C))
			{
				result = 30000.0;
			}
			else if (kindId == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Primary))
			{
				result = 30000.0;
			}
			else if (kindId == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.D))
			{
				result = ScaleBase4;
			}
			else
			{
				result = 0.0;
			}
			return result;
		}

		/// <summary>
		/// Eight tiers with exclusive upper bounds, so an amount exactly on a threshold takes the
		/// higher tier. Each tier's base equals the previous tier's payment at that threshold;
		/// 1,000,000 gives 10,000 + 0.02 * 750,000 = 25,000 either way. Example: 5,000,000 gives
		/// 45,000 + 0.005 * 2,000,000 = 55,000.
		/// </summary>
		private void ApplyAmountScale(BenefitRequest request, BenefitResult result)
		{
			result.Date = request.Date;
			double amount = request.Amount;
			if (amount < 250000.0)
			{
				result.Formula = string.Format(StringTable.bns(), 0.04.ToString(StringTable.bnI()), amount.ToString(StringTable.bgZ()));
				result.Payment = 0.04 * amount;
				return;
			}
			if (amount < 1000000.0)
			{
				result.Formula = string.Format(StringTable.bnT(), 10000.0.ToString(StringTable.bgZ()), 0.02.ToString(StringTable.bnI()), amount.ToString(StringTable.bgZ()), 250000.0.ToString(StringTable.bgZ()));
				result.Payment = 10000.0 + 0.02 * (amount - 250000.0);
				return;
			}
			if (amount < 3000000.0)
			{
				result.Formula = string.Format(StringTable.bnT(), 25000.0.ToString(StringTable.bgZ()), 0.01.ToString(StringTable.bnI()), amount.ToString(StringTable.bgZ()), 1000000.0.ToString(StringTable.bgZ()));
				result.Payment = 25000.0 + 0.01 * (amount - 1000000.0);
				return;
			}
			if (amount < 10000000.0)
			{
				result.Formula = string.Format(StringTable.bnT(), 45000.0.ToString(StringTable.bgZ()), 0.005.ToString(StringTable.bnI()), amount.ToString(StringTable.bgZ()), 3000000.0.ToString(StringTable.bgZ()));
				result.Payment = 45000.0 + 0.005 * (amount - 3000000.0);
				return;
			}
			if (amount < 100000000.0)
			{
				result.Formula = string.Format(StringTable.bnT(), 80000.0.ToString(StringTable.bgZ()), 0.003.ToString(StringTable.bnI()), amount.ToString(StringTable.bgZ()), 10000000.0.ToString(StringTable.bgZ()));
				result.Payment = 80000.0 + 0.003 * (amount - 10000000.0);
				return;
			}
			if (amount < 300000000.0)
			{
				result.Formula = string.Format(StringTable.bnT(), 350000.0.ToString(StringTable.bgZ()), 0.002.ToString(StringTable.bnI()), amount.ToString(StringTable.bgZ()), 100000000.0.ToString(StringTable.bgZ()));
				result.Payment = 350000.0 + 0.002 * (amount - 100000000.0);
				return;
			}
			if (amount < 1000000000.0)
			{
				result.Formula = string.Format(StringTable.bnT(), 750000.0.ToString(StringTable.bgZ()), 0.0001.ToString(StringTable.bnI()), amount.ToString(StringTable.bgZ()), 300000000.0.ToString(StringTable.bgZ()));
				result.Payment = 750000.0 + 0.0001 * (amount - 300000000.0);
				return;
			}
			result.Formula = string.Format(StringTable.bnT(), 820000.0.ToString(StringTable.bgZ()), 1E-05.ToString(StringTable.bnI()), amount.ToString(StringTable.bgZ()), 1000000000.0.ToString(StringTable.bgZ()));
			result.Payment = 820000.0 + 1E-05 * (amount - 1000000000.0);
		}

		/// <summary>
		/// Without a procedure it uses the request's Percentage and Amount. With one, it sums fees
		/// and paid amounts for kinds 1 and 2, kind 3 with sub-kind 1, and kind 10 when the debtor
		/// check is true. The basis is the paid total, and the rate is paid / fees * 100. Example:
		/// fees 400,000 and paid 200,000 give 50, so the payment is 0.06 * 200,000 = 12,000.
		/// </summary>
		private void ApplyShareRate(BenefitRequest request, BenefitResult result)
		{
			result.Date = request.Date;
			if (request.Procedure == null)
			{
				result.Rate = request.Percentage;
				result.Basis = request.Amount;
			}
			else
			{
				bool flag = DebtorRepository.HasDefaultDebtor(request.Procedure.B, null);
				decimal d = default(decimal);
				decimal d2 = default(decimal);
				int num = 0;
				AccumulateBatchTotals(1, 0, request.Procedure, result.Date, ref d2, ref d, ref num);
				AccumulateBatchTotals(2, 0, request.Procedure, result.Date, ref d2, ref d, ref num);
				AccumulateBatchTotals(3, 1, request.Procedure, result.Date, ref d2, ref d, ref num);
				if (flag)
				{
					AccumulateBatchTotals(10, 0, request.Procedure, result.Date, ref d2, ref d, ref num);
				}
				result.Basis = Convert.ToDouble(d);
				// Zero fees leave the rate at 0, which selects the lowest share tier.
				if (Convert.ToDouble(d2) != 0.0)
				{
					result.Rate = Convert.ToDouble(Math.Round(decimal.Divide(decimal.Multiply(new decimal(100L), d), d2), 2));
				}
			}
			// Lower bounds are inclusive, so a rate of exactly 75 takes 0.07.
			if (result.Rate >= 75.0)
			{
				result.Formula = 0.07.ToString(StringTable.bnI()) + StringTable.bni() + result.Basis.ToString(StringTable.bgZ());
				result.Payment = 0.07 * result.Basis;
			}
			else if (result.Rate >= 50.0)
			{
				result.Formula = 0.06.ToString(StringTable.bnI()) + StringTable.bni() + result.Basis.ToString(StringTable.bgZ());
				result.Payment = 0.06 * result.Basis;
			}
			else if (result.Rate >= 25.0)
			{
				result.Formula = 0.045.ToString(StringTable.bnI()) + StringTable.bni() + result.Basis.ToString(StringTable.bgZ());
				result.Payment = 0.045 * result.Basis;
			}
			else
			{
				result.Formula = 0.03.ToString(StringTable.bnI()) + StringTable.bni() + result.Basis.ToString(StringTable.bgZ());
				result.Payment = 0.03 * result.Basis;
			}
		}

		/// <summary>
		/// Adds into the caller's totals through ref, so several calls build one sum. Registry rows
		/// for the procedure, kind, date and sub-kind are loaded into a new dataset. For each row,
		/// the ledger amounts whose AltId equals its ProfileId and whose RegistryId equals ParentId
		/// are summed. The row's Fee2 is always added, while the paid sum and count grow only when
		/// that sum is positive. The checked byte casts throw for kind or sub-kind outside 0..255.
		/// </summary>
		public void AccumulateBatchTotals(int kind, int subKind, ManagerProcedureDataSet.ManagerProcedureRow procedure, DateTime date, ref decimal totalFees, ref decimal totalPaid, ref int paidCount)
		{
			CreditorRegistryDataSet dataSet = new CreditorRegistryDataSet();
			checked
			{
				AmountQueries.LoadDailyEntries(procedure.IdentifierValue4, (byte)kind, date, (byte)subKind, (byte)0, dataSet);
			}
			foreach (CreditorRegistryDataSet.CreditorRegistryRow item in dataSet.a)
			{
				CreditorRegistryDataSet.CreditorRegistryRow current = item;
				decimal d = default(decimal);
				// Ledger rows go into the same dataset's table, and the filter on AltId below
				// picks out the rows that belong to the current registry row.
				LedgerRepository.FillByGuidAndDate(current.ProfileId, date, dataSet, null);
				CreditorRegistryDataSet.CreditorRow2[] array = dataSet.B.Where(row => row.AltId == current.ProfileId && row.RegistryId == row.ParentId).ToArray<CreditorRegistryDataSet.CreditorRow2>();
				for (int i = 0; i < array.Length; i = checked(i + 1))
				{
					CreditorRegistryDataSet.CreditorRow2 row = array[i];
					d += row.Amount;
				}
				totalFees += current.Fee2;
				if (d > Decimal.Zero)
				{
					totalPaid += d;
					paidCount = checked(paidCount + 1);
				}
			}
		}

		/// <summary>
		/// A declared outcome pays 8 percent of the ledger claim total at the procedure date;
		/// 500,000 gives 40,000. Any other outcome pays 3 percent of the request amount, and Date
		/// stays unset, so the report leaves out the date.
		/// </summary>
		private void ApplyOutcomeRate(BenefitRequest request, BenefitResult result)
		{
			if (request.Outcome == BankruptcyOutcome.Declared)
			{
				double num = SumClaimAmounts(request.Procedure, result);
				result.Formula = 0.08.ToString(StringTable.bnI()) + StringTable.bni() + num.ToString(StringTable.bgZ());
				result.Payment = 0.08 * num;
				result.Basis = num;
			}
			else
			{
				result.Formula = 0.03.ToString(StringTable.bnI()) + StringTable.bni() + request.Amount.ToString(StringTable.bgZ());
				result.Payment = 0.03 * request.Amount;
				result.Basis = request.Amount;
			}
		}

		/// <summary>
		/// Uses DateValue10 when column 17 is set and DateValue2 otherwise, and writes that date
		/// into the result for the report. It sums ledger amounts for codes 1, 2 and 3, plus code
		/// 10 when the debtor check is true, which are the same codes ApplyShareRate queries.
		/// </summary>
		private double SumClaimAmounts(ManagerProcedureDataSet.ManagerProcedureRow procedure, BenefitResult result)
		{
			double num = 0.0;
			result.Date = procedure.DateValue2;
			if (!procedure.IsColumn17Null())
			{
				result.Date = procedure.DateValue10;
			}
			if (procedure != null)
			{
				bool flag = DebtorRepository.HasDefaultDebtor(procedure.B, null);
				num = (double)LedgerRepository.GetAmountByCode(procedure.IdentifierValue4, (byte)1, result.Date);
				num += (double)LedgerRepository.GetAmountByCode(procedure.IdentifierValue4, (byte)2, result.Date);
				num += (double)LedgerRepository.GetAmountByCode(procedure.IdentifierValue4, (byte)3, result.Date);
				if (flag)
				{
					num += (double)LedgerRepository.GetAmountByCode(procedure.IdentifierValue4, (byte)10, result.Date);
				}
			}
			return num;
		}
	}
}
