/*
 * Declares an imported Office COM indexer keyed by LanguageId and several COM-visible, cloneable,
 * read-only record interfaces in the Csv namespace. It also declares control-side contracts for
 * recipient contacts, entity labels, batch sources, labeled values, contact records and keyed
 * values, which mostly come as getter and setter pairs over strings.
 */
using App.Access;
using App.Binding;
using App.Core2;
using App.CreditorDemands;
using App.Import2;
using App.Lists;
using Contracts;
using System;
using System.Collections;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace App.Csv
{
	/// <summary>
	/// The GUID plus TypeIdentifier make this declaration type-equivalent to the Office interop
	/// type with the same GUID, so neither attribute may change.
	/// </summary>
	[ComImport]
	[Guid("000C0353-0000-0000-C000-000000000046")]
	[TypeIdentifier]
	public interface IIndexedReader : IOfficeObject
	{
		[IndexerName("Item")]
		[DispId(1)]
		int this[[In] LanguageId p0]
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1)]
			get;
		}
	}

	/// <summary>
	/// ComVisible exposes these read-only record interfaces to COM, and ICloneable lets callers
	/// copy a record.
	/// </summary>
	[ComVisible(true)]
	public interface IAccountSummary : IRowInfo, ICloneable
	{
		[SpecialName]
		string GetLabel();

		[SpecialName]
		int GetCount();

		[SpecialName]
		double GetRatio();

		[SpecialName]
		DateTime GetCreatedAt();

		[SpecialName]
		int GetScore();

		[SpecialName]
		double GetWeight();
	}

	[ComVisible(true)]
	public interface ITimestampedText : IRowInfo, ICloneable
	{
		[SpecialName]
		string GetTitle();

		[SpecialName]
		string GetCode();

		[SpecialName]
		DateTime GetDate();
	}

	/// <summary>
	/// IRecordInfo, IDocumentHeader and ITitled extend IRecordSource, while the other three extend
	/// IRowInfo.
	/// </summary>
	[ComVisible(true)]
	public interface IRecordInfo : IRecordSource, ICloneable
	{
		[SpecialName]
		string Unit();

		[SpecialName]
		int SheetNumber();

		[SpecialName]
		double Volume();

		[SpecialName]
		DateTime MeasuredOn();

		[SpecialName]
		int Copies();

		[SpecialName]
		double Coefficient();
	}

	[ComVisible(true)]
	public interface INamedItem : IRowInfo, ICloneable
	{
		[SpecialName]
		string GetName();
	}

	[ComVisible(true)]
	public interface IDocumentHeader : IRecordSource, ICloneable
	{
		[SpecialName]
		string GetHeader();

		[SpecialName]
		string GetFooter();

		[SpecialName]
		DateTime GetDate();
	}

	[ComVisible(true)]
	public interface ITitled : IRecordSource, ICloneable
	{
		[SpecialName]
		string GetSubtitle();
	}
}
namespace App.Controls
{
	/// <summary>
	/// The entity name is get-only here, while alias and contact can be set; of those two, only
	/// alias can also be read back.
	/// </summary>
	public interface IRecipientContact : IContactDetails
	{
		[SpecialName]
		string GetEntityName();

		[SpecialName]
		void SetAlias(string p0);

		[SpecialName]
		string GetAlias();

		[SpecialName]
		void SetContact(string p0);
	}

	public interface IEntityLabel : ITextFields
	{
		[SpecialName]
		string GetSummary();

		[SpecialName]
		void SetNote(string p0);
	}

	/// <summary>
	/// Resolve maps an INode to a FileNameSequencer, and GetItems returns an untyped list.
	/// </summary>
	public interface IBatchSource : IItemProvider
	{
		FileNameSequencer Resolve(INode p0);

		[SpecialName]
		IList GetItems();
	}

	public interface ILabeledValue : IAnnotation
	{
		[SpecialName]
		string GetLabel();

		[SpecialName]
		void SetLabel(string p0);
	}

	public interface IContactRecord : ITextFields
	{
		[SpecialName]
		string GetTitle();

		[SpecialName]
		void SetTitle(string p0);

		[SpecialName]
		string GetDescription();

		[SpecialName]
		void SetDescription(string p0);
	}

	public interface IKeyedValue : ICounterSource
	{
		[SpecialName]
		string GetValue();

		[SpecialName]
		void SetValue(string p0);
	}
}
