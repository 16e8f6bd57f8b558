/*
 * Builds a new procedure record from a ManagerProcedureRow and an ownership kind. It gets a fresh
 * identifier, ids copied from the row, a category and stage of 1, a type code mapped from the
 * kind, and a creation date with an expiry 30 days later. The properties are plain wrappers over
 * private fields.
 */
using System;
using System.Runtime.InteropServices;
using CreditorRegistry;
using OwnershipType2 = App.Data4.RecordHelper.OwnershipType2;

namespace App.Data4
{
	[ComVisible(true)]
	public class ProcedureRecord
	{
		public Guid Identifier
		{
			get
			{
				return identifier;
			}
			set
			{
				identifier = value;
			}
		}

		public Guid DocumentId
		{
			get
			{
				return documentId;
			}
			set
			{
				documentId = value;
			}
		}

		public Guid OwnerId
		{
			get
			{
				return ownerId;
			}
			set
			{
				ownerId = value;
			}
		}

		public short Category
		{
			get
			{
				return category;
			}
			set
			{
				category = value;
			}
		}

		public short TypeCode
		{
			get
			{
				return typeCode;
			}
			set
			{
				typeCode = value;
			}
		}

		public DateTime CreatedAt
		{
			get
			{
				return createdAt;
			}
			set
			{
				createdAt = value;
			}
		}

		public DateTime ExpiresAt
		{
			get
			{
				return expiresAt;
			}
			set
			{
				expiresAt = value;
			}
		}

		public short Stage
		{
			get
			{
				return stage;
			}
			set
			{
				stage = value;
			}
		}

		public ProcedureRecord(ManagerProcedureDataSet.ManagerProcedureRow aa, OwnershipType2 ab)
		{
			// A new Guid is made on each construction, so two records built from the same row
			// never share an identifier.
			Identifier = Guid.NewGuid();
			DocumentId = aa.IdentifierValue4;
			OwnerId = aa.B;
			Category = 1;
			TypeCode = ProcedureRecord.ToTypeCode(ab);
			// DateValue13 is used unless column 36 is null, in which case DateValue1 is used.
			// ExpiresAt is then 30 days after whichever date was chosen.
			if (aa.IsColumn36Null())
			{
				CreatedAt = aa.DateValue1;
			}
			else
			{
				CreatedAt = aa.DateValue13;
			}
			ExpiresAt = CreatedAt.AddDays(30.0);
			Stage = 1;
		}

		/// <summary>
		/// A and C map to 11; Secondary, b, Primary and d to 7; B and D to 1. E alone maps to 18,
		/// and e and F to 19. Any other kind gives -1, the value of UnknownCode.
		/// </summary>
		private static short ToTypeCode(OwnershipType2 aa)
		{
			short num;
			switch (aa)
			{
			case OwnershipType2.A:
			case OwnershipType2.C:
				num = 11;
				break;
			case OwnershipType2.Secondary:
			case OwnershipType2.b:
			case OwnershipType2.Primary:
			case OwnershipType2.d:
				num = 7;
				break;
			case OwnershipType2.B:
			case OwnershipType2.D:
				num = 1;
				break;
			case OwnershipType2.E:
				num = 18;
				break;
			case OwnershipType2.e:
			case OwnershipType2.F:
				num = 19;
				break;
			default:
				num = -1;
				break;
			}
			return num;
		}

		/// <summary>
		/// The constructor and ToTypeCode assign literals equal to these constants, so editing a
		/// constant does not change what they assign.
		/// </summary>
		public const short DefaultState = 1;

		private const short InitialCategory = 1;

		public const short UnknownCode = -1;

		private const short GroupATypeCode = 11;

		private const short GroupBTypeCode = 7;

		private const short GroupCTypeCode = 1;

		private const short SingleTypeCode = 18;

		private const short GroupDTypeCode = 19;

		private const int ExpiryDays = 30;

		private Guid identifier;

		private Guid documentId;

		private Guid ownerId;

		private short category;

		private short typeCode;

		private DateTime createdAt;

		private DateTime expiresAt;

		private short stage;
	}
}
