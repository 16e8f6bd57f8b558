/*
 * Copies, compares, serializes and formats addresses and subjects. AddressUtil works on single
 * IAddress values and on subjects that hold several addresses. SubjectUtil builds on it: when
 * copying, it copies the shared fields first, then copies name fields only if both subjects are of
 * the same kind. For naming and XML output it routes each subject to the legal-person or
 * natural-person helpers according to the subject's Type. The text formatters join non-empty parts
 * with ", " in several fixed orders, the XML writer leaves out empty parts, and the CSV writer
 * keeps column positions even when data is missing.
 */
using System;
using System.Text;
using System.Xml;
using System.IO;
using OBVEVO.Common.CS.USettings;

using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Subjects
{
	/// <summary>
	/// всякие полезные импортные методы для адреса
	/// </summary>
	public class AddressUtil
	{
		/// <summary>
		/// Copies the four text fields into the existing target object, so both addresses must be
		/// non-null because no new object is created.
		/// </summary>
		public static void CopyFromTo( IAddress from, IAddress to )
		{
			to.AddressLine =	from.AddressLine;
			to.City =			from.City;
			to.Province =		from.Province;
			to.ZipCode =		from.ZipCode;
		}

		/// <summary>
		/// Compares all four parts by string equality, so a null part and an empty part count as
		/// different.
		/// </summary>
		public static bool AreEqual( IAddress a1, IAddress a2 )
		{
			return a1.AddressLine == a2.AddressLine && a1.City == a2.City && a1.Province == a2.Province && a1.ZipCode == a2.ZipCode;
		}

		/// <summary>
		/// The overloads form a chain from the richest interface down: this one copies the notify
		/// address type and hands on to the default-type copy, which in turn copies the three
		/// addresses.
		/// </summary>
		public static void CopyFromTo( IFullDefNotifyAddressed from, IFullDefNotifyAddressed to )
		{
			to.AddressTypeForNotify = from.AddressTypeForNotify;
			CopyFromTo( (IFullDefAddressed)from, (IFullDefAddressed)to );
		}

		public static void CopyFromTo( IFullDefAddressed from, IFullDefAddressed to )
		{
			to.DefaultAddressType =		from.DefaultAddressType;
			CopyFromTo( (IFullAddressed)from, (IFullAddressed)to );
		}

		/// <summary>
		/// Copies the legal, postal and real addresses in place, so each target address object must
		/// already exist.
		/// </summary>
		public static void CopyFromTo( IFullAddressed from, IFullAddressed to )
		{
			CopyFromTo( from.LegalAddress, to.LegalAddress );
			CopyFromTo( from.Address, to.Address );
			CopyFromTo( from.RealAddress, to.RealAddress );
		}

		/// <summary>
		/// Expects the reader to be inside the element named by tag. It reads forward, fills fields
		/// from the known child elements and stops right after the closing tag of that name.
		/// Unknown children are passed over, and fields whose elements are absent keep their
		/// current values.
		/// </summary>
		public static void ReadFromXml( XmlReader reader, IAddress adr, string tag )
		{
			while ( reader.Read() )
			{
				if( reader.NodeType == XmlNodeType.Element )
				{
					// A self-closing child carries no text, so its field is left unchanged.
					if ( reader.IsEmptyElement )
						continue;
					if( "ZipCode" == reader.Name )
					{
						// Reads one node further and takes the value only if the element's content
						// starts with a text node, so content starting with, for example, a
						// comment or CDATA leaves the field untouched.
						if ( reader.Read() && ( reader.NodeType == XmlNodeType.Text ) )
							adr.ZipCode =		reader.Value;
					}
					else if( "Province" == reader.Name )
					{
						if ( reader.Read() && ( reader.NodeType == XmlNodeType.Text ) )
							adr.Province =		reader.Value;
					}
					else if( "City" == reader.Name )
					{
						if ( reader.Read() && ( reader.NodeType == XmlNodeType.Text ) )
							adr.City =			reader.Value;
					}
					else if( "AddressLine" == reader.Name )
					{
						if ( reader.Read() && ( reader.NodeType == XmlNodeType.Text ) )
							adr.AddressLine =	reader.Value;
					}
				}
				else if( reader.NodeType == XmlNodeType.EndElement )
				{
					// Closing tags of child elements also arrive here, but only the one matching
					// tag ends the loop; otherwise reading goes on to the end of the input.
					if( tag == reader.Name )
						return;
				}
			}
		}

		/// <summary>
		/// Writes nothing when the address is null or all four parts are null or empty, so the
		/// element is absent rather than empty. Otherwise only non-empty parts become children,
		/// e.g. only ZipCode "123456" set gives the tag wrapping a single ZipCode child.
		/// </summary>
		public static void WriteToXml( XmlWriter writer, IAddress adr, string tag )
		{
			if ( adr == null )
				return;

			bool b1 = ( adr.ZipCode != null && adr.ZipCode != "" );
			bool b2 = ( adr.Province != null && adr.Province != "" );
			bool b3 = ( adr.City != null && adr.City != "" );
			bool b4 = ( adr.AddressLine != null && adr.AddressLine != "" );

			if ( ( b1 || b2 || b3 || b4 ) == false )
				return;

			writer.WriteStartElement( tag );
			if ( b1 )
				writer.WriteElementString( "ZipCode", adr.ZipCode );
			if ( b2 )
				writer.WriteElementString( "Province", adr.Province );
			if ( b3 )
				writer.WriteElementString( "City", adr.City );
			if ( b4 )
				writer.WriteElementString( "AddressLine", adr.AddressLine );

			writer.WriteEndElement();
		}

		/// <summary>
		/// Always emits two columns, each followed by the splitter: the zip code, then province,
		/// city and address line joined by ", ". Trim strips commas and spaces only at the ends, so
		/// Province "", City "C", AddressLine "" gives "C", while a missing middle part remains as
		/// ", , ". A null address writes two bare splitters so later columns stay aligned.
		/// </summary>
		public static void WriteToCsv( TextWriter writer, IAddress a, string csv_splitter )
		{
			if ( a == null ) 
			{
				writer.Write( csv_splitter ); writer.Write( csv_splitter );
				return;
			}
			writer.Write( a.ZipCode ); writer.Write( csv_splitter );
			writer.Write( string.Format( "{0}, {1}, {2}", a.Province, a.City, a.AddressLine ).Trim( new Char[] { ',',' ' } ) ); writer.Write( csv_splitter );
		}

		/// <summary>
		/// Appends City and then AddressLine, putting ", " before each one when the builder already
		/// holds text; empty parts are skipped.
		/// </summary>
		private static void getCACM( IAddress address, StringBuilder sb )
		{
			string s =	address.City;
			if ( s != "" )
			{
				if ( sb.Length != 0 )
					sb.Append( ", " );

				sb.Append( s );
			}

			string str =	address.AddressLine;
			if ( str != "" )
			{
				if ( sb.Length != 0 )
					sb.Append( ", " );

				sb.Append( str );
			}
		}

		/// <summary>
		/// Joins the same way as getCACM, but in the order AddressLine, then City.
		/// </summary>
		private static void getCAM( IAddress address, StringBuilder sb )
		{
			string s =	address.AddressLine;
			if ( s != "" )
			{
				if ( sb.Length != 0 )
					sb.Append( ", " );

				sb.Append( s );
			}

			string str =	address.City;
			if ( str != "" )
			{
				if ( sb.Length != 0 )
					sb.Append( ", " );

				sb.Append( str );
			}
		}

		/// <summary>
		/// Order is Province, City, AddressLine; e.g. "R", "C", "L" gives "R, C, L", and with an
		/// empty Province it gives "C, L".
		/// </summary>
		public static string AddressText( IAddress address )
		{
			StringBuilder sb = new StringBuilder();

			string _Province =	address.Province;
			if ( _Province != "" )
				sb.Append( _Province );

			getCACM( address, sb );
			
			return sb.ToString();
		}

		/// <summary>
		/// Order is ZipCode, Province, City, AddressLine, each separated by ", ".
		/// </summary>
		public static string AddressTextWithZipCode( IAddress address )
		{
			StringBuilder sb = new StringBuilder();

			string _ZipCode =	address.ZipCode;
			if ( _ZipCode != "" )
				sb.Append( _ZipCode );

			string _Province =	address.Province;
			if ( _Province != "" )
			{
				if ( sb.Length != 0 )
					sb.Append( ", " );

				sb.Append( _Province );
			}

			getCACM( address, sb );
			
			return sb.ToString();
		}

		/// <summary>
		/// Order is City, AddressLine, Province, ZipCode, the reverse grouping of
		/// AddressTextWithZipCode.
		/// </summary>
		public static string AddressTextWithZipCodeRevert( IAddress address )
		{
			StringBuilder sb = new StringBuilder();

			getCACM( address, sb );
			
			string _Province =	address.Province;
			if ( _Province != "" )
			{
				if ( sb.Length != 0 )
					sb.Append( ", " );

				sb.Append( _Province );
			}

			string _ZipCode =	address.ZipCode;
			if ( _ZipCode != "" )
			{
				if ( sb.Length != 0 )
					sb.Append( ", " );

				sb.Append( _ZipCode );
			}

			return sb.ToString();
		}

		/// <summary>
		/// Order is AddressLine, City, Province.
		/// </summary>
		public static string AddressTextRevert( IAddress address )
		{
			StringBuilder sb = new StringBuilder();


			getCAM( address, sb );
			
			string _Province =	address.Province;
			if ( _Province != "" )
			{
				if ( sb.Length != 0 )
					sb.Append( ", " );

				sb.Append( _Province );
			}

			return sb.ToString();
		}
	}

	public class SubjectUtil
	{
		/// <summary>
		/// Any subject whose Type is not assignable to ILegalPerson is cast to INaturalPerson, so
		/// every subject must implement one of the two or the cast throws.
		/// </summary>
		public static string NameForList( ISubject em )
		{
			if ( typeof( ILegalPerson ).IsAssignableFrom( em.Type ) )
			{
				ILegalPerson lp = (ILegalPerson)em;
				return LegalPersonUtil.NameForList( lp );
			}
			else
			{
				INaturalPerson np = (INaturalPerson)em;
				return NaturalPersonUtil.NameForList( np ).Trim();
			}
		}

		/// <summary>
		/// Dispatches the same way as NameForList, but returns the natural-person name without
		/// trimming it.
		/// </summary>
		public static string FullName( ISubject em )
		{
			if ( typeof( ILegalPerson ).IsAssignableFrom( em.Type ) )
			{
				ILegalPerson lp = (ILegalPerson)em;
				return LegalPersonUtil.FullName( lp );
			}
			else
			{
				INaturalPerson np = (INaturalPerson)em;
				return NaturalPersonUtil.NameForList( np );
			}
		}

		/// <summary>
		/// Copies the address set through the richest interface both subjects share:
		/// notify-addressed first, else full-addressed, else only Address. It then copies Note and
		/// Email. Phone, the sender flag, numbering settings and the blocker are copied only when
		/// both sides implement the matching interface.
		/// </summary>
		internal static void CopyCommonFromTo( ISubject from, ISubject to )
		{
			IFullDefNotifyAddressed fda1 = from as IFullDefNotifyAddressed;
			IFullDefNotifyAddressed fda2 = to as IFullDefNotifyAddressed;
			if ( fda1 != null && fda2 != null )
			{
				AddressUtil.CopyFromTo( fda1, fda2 );
			}
			else
			{
				IFullAddressed fa1 = from as IFullAddressed;
				IFullAddressed fa2 = to as IFullAddressed;
				if ( fa1 != null && fa2 != null )
				{
					AddressUtil.CopyFromTo( fa1, fa2 );
				}
				else
				{
					AddressUtil.CopyFromTo( from.Address, to.Address );
				}
			}
			to.Note =			from.Note;
			to.Email =			from.Email;
			IPhoned phoned1 = from as IPhoned;
			IPhoned phoned2 = to as IPhoned;
			if ( phoned1 != null && phoned2 != null )
				phoned2.Phone =		phoned1.Phone;

			ISenderable sender1 = from as ISenderable;
			ISenderable sender2 = to as ISenderable;
			if ( sender1 != null && sender2 != null )
				sender2.IsSender =	sender1.IsSender;
			
			IFullNumberingSettings f_ns1 = from as IFullNumberingSettings;
			IFullNumberingSettings f_ns2 = to as IFullNumberingSettings;
			if ( f_ns1 != null && f_ns2 != null )
			{
				NumberingSettingsUtil.CopyFromTo( f_ns1, f_ns2 );
			}
			IBlocked b1 = from as IBlocked;
			IBlocked b2 = to as IBlocked;
			if ( b1 != null && b2 != null )
				b2.Blocker =	b1.Blocker;
		}

		/// <summary>
		/// Name fields are copied only when both subjects are natural persons or both are legal
		/// persons; a mixed pair gets only the common fields.
		/// </summary>
		public static void CopyFromTo( ISubject from, ISubject to )
		{
			CopyCommonFromTo( from, to );

			Type fromType =	from.Type;
			Type toType =	to.Type;

			Type natType =	typeof( INaturalPerson );
			Type lType =	typeof( ILegalPerson );

			if ( natType.IsAssignableFrom( fromType ) && natType.IsAssignableFrom( toType ) )
			{
				NaturalPersonUtil.CopyFromTo( (INaturalPersonName)from, (INaturalPersonName)to );
			}
			else if ( lType.IsAssignableFrom( fromType ) && lType.IsAssignableFrom( toType ) )
			{
				LegalPersonUtil.CopyFromTo( (ILegalPersonName)from, (ILegalPersonName)to );
			}
		}

		/// <summary>
		/// For IFullAddressed subjects the tags are remapped: Address is written under
		/// "AddressPost", LegalAddress under "Address" and RealAddress under "AddressFact", so any
		/// reader must use the same mapping. Empty addresses are left out by
		/// AddressUtil.WriteToXml.
		/// </summary>
		public static void WriteFieldsToXml( XmlWriter writer, ISubject em )
		{
			writer.WriteElementString( "Note", em.Note );
			writer.WriteElementString( "Email", em.Email );

			IFullAddressed fa = em as IFullAddressed;
			if ( fa == null )
			{
				AddressUtil.WriteToXml( writer, em.Address, "Address" );
			}
			else
			{
				AddressUtil.WriteToXml( writer, fa.Address, "AddressPost" );
				AddressUtil.WriteToXml( writer, fa.LegalAddress, "Address" );
				AddressUtil.WriteToXml( writer, fa.RealAddress, "AddressFact" );
			}
			
			IBlocked b = em as IBlocked;
			// The Blocker element is written only when its value is non-empty.
			if ( b != null && !string.IsNullOrEmpty( b.Blocker ) )
				writer.WriteElementString( "Blocker", b.Blocker );
		}

		public static void WriteToXml( XmlWriter writer, ISubject em )
		{
			if ( typeof( ILegalPerson).IsAssignableFrom( em.Type ) )
			{
				ILegalPerson lp = (ILegalPerson)em;
				LegalPersonUtil.WriteToXml( writer, lp );
			}
			else
			{
				INaturalPerson np = (INaturalPerson)em;
				NaturalPersonUtil.WriteToXml( writer, np );
			}
		}

		/// <summary>
		/// Writes one row with the list name, zip code, address text and email, ending in a line
		/// break. A null subject writes nothing, not even an empty row. Only em.Address goes into
		/// the row; legal and real addresses are not included.
		/// </summary>
		public static void WriteToCsv( TextWriter writer, ISubject em, string csv_splitter )
		{
			if ( em == null ) return;
			writer.Write( NameForList( em ) ); writer.Write( csv_splitter );
			AddressUtil.WriteToCsv( writer, em.Address, csv_splitter );
			writer.WriteLine( em.Email );
		}

		public static bool isFullAddressed = true;
	}
}
