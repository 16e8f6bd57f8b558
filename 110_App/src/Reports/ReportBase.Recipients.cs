/*
 * Builds the text fragments that report templates insert: names, salutations, dates, contact
 * details, amounts and multi-line schedules and notices. Many helpers read only the first row of a
 * collection returned by Items(), Taxes(), Loans() or Payments() and fall back to an empty string
 * or a StringTable default when that collection has no rows. Contact details are loaded by key
 * through AddressRepository.LoadByKey. GetRowFieldValue acts as a shared field selector: the
 * GetRecipient and addressee helpers pass a key and a StringTable selector to it, and it returns
 * one field or a combination of fields. Stored amounts are divided by 1000 before display when the
 * UseAntialiasing setting is on.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Text;
using System.Text.RegularExpressions;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace Reports
{
	public abstract partial class ReportBase
	{
		/// <summary>
		/// Loads the account data for abjx and scans its Accounts rows for one whose Email equals
		/// filename. Both sides are lowercased, so "A@x" matches "a@X". A matching account whose
		/// transaction set is empty does not end the search, so the scan goes on to later rows. The
		/// first match that has transactions returns the currency text of Transactions[0].C. If no
		/// row matches, the StringTable.aGL() text is returned.
		/// </summary>
		protected string FindFieldValue(string filename)
		{
			IEnumerator enumerator = default;
			global::DataSync.AccountDataSet val = global::AppointmentSync.AccountRepository.LoadAccountDataOnConnection(this.abjx, (IDbTransaction)null, (IDbConnection)null);
			try
			{
				enumerator = val.Accounts.Rows.GetEnumerator();
				while (enumerator.MoveNext())
				{
					global::DataSync.AccountDataSet.AccountRow val2 = (global::DataSync.AccountDataSet.AccountRow)enumerator.Current;
					if (Operators.CompareString(val2.Email.ToLower(), filename.ToLower(), false) == 0)
					{
						global::DataSync.AccountDataSet val3 = global::AppointmentSync.AccountRepository2.LoadByGuidAndNumber(val2.AccountId, 5);
						if (val3.Transactions.r > 0)
						{
							// With UseAntialiasing on, the stored value is scaled down before it
							// is formatted: C = 12500 becomes 12.5 through decimal.Divide.
							if (global::AmaCore.AppConfig.k().UseAntialiasing)
							{
								return global::AmaCore.CommonHelpers.DecimalToCurrencyText(decimal.Divide(val3.Transactions[0].C, new decimal(1000)));
							}
							return global::AmaCore.CommonHelpers.DecimalToCurrencyText(val3.Transactions[0].C);
						}
					}
				}
			}
			finally
			{
				// The non-generic IEnumerator has no Dispose, so the enumerator is disposed only
				// when it also implements IDisposable.
				if (enumerator is IDisposable)
				{
					(enumerator as IDisposable).Dispose();
				}
			}
			return global::App.Resources.StringTable.aGL();
		}

		/// <summary>
		/// Returns field B of the first Items() row, or an empty string when there are no rows.
		/// </summary>
		protected string GetFirstItemName()
		{
			string result;
			if (this.Items().A.ao > 0)
			{
				result = this.Items().A[0].B;
			}
			else
			{
				result = string.Empty;
			}
			return result;
		}

		/// <summary>
		/// Returns the date f of the entry loaded by the A and H keys of the first Items() row. The
		/// entry is used only when that row's Bb() is false and the loaded row's X() is false.
		/// Every other case, including no item rows or no entry rows, falls through to BaseDate().
		/// Both paths use the long date format.
		/// </summary>
		protected string GetPrimaryDocumentText()
		{
			global::CreditorRegistry.AccountSet com;
			string result;
			if (this.Items().A.ao > 0 && !this.Items().A[0].Bb())
			{
				com = global::DataAccess.EntryRepository.LoadByIds(this.Items().A[0].A, this.Items().A[0].H);
				if (com.A.Rows.Count > 0 && !com.A[0].X())
				{
					return global::AmaCore.CommonHelpers.FormatDate(com.A[0].f, global::AmaCore.CommonHelpers.DateMode.Long);
				}
			}
			result = global::AmaCore.CommonHelpers.FormatDate(global::AmaCore.CommonHelpers.BaseDate(), global::AmaCore.CommonHelpers.DateMode.Long);
			return result;
		}

		protected string GetFirstPersonName()
		{
			global::DataSync.DebtorTable.DebtorRow eoi;
			string result;
			// The four name parts h, I, i and J of the first row are joined in Standard mode. An
			// empty Items() collection gives an empty string, not a default.
			if (this.Items().A.ao > 0)
			{
				eoi = this.Items().A[0];
				result = global::AmaCore.TextUtils.JoinParts(eoi.h, eoi.I, eoi.i, eoi.J, global::AmaCore.TextUtils.JoinMode.Standard);
			}
			else
			{
				result = string.Empty;
			}
			return result;
		}

		/// <summary>
		/// Concatenates one formatted entry per family model from FilterDebtorFamilies(). The
		/// separator CachedString745() is written before every entry, the first included, so a
		/// non-empty result always starts with it. No families gives an empty string.
		/// </summary>
		protected string BuildDebtorFamilyList()
		{
			string text = string.Empty;
			IEnumerator<OBVEVO.Domain.DebtorFamily.DebtorFamilyModel> enumerator = default;
			try
			{
				enumerator = this.FilterDebtorFamilies().GetEnumerator();
				while (enumerator.MoveNext())
				{
					OBVEVO.Domain.DebtorFamily.DebtorFamilyModel debtorFamilyModel = enumerator.Current;
					text += global::App.Resources.StringTable.CachedString745();
					OBVEVO.Domain.PassportDocument.PassportInfo passport = debtorFamilyModel.Passport;
					// The birth date slot is filled only when Passport exists and has a BirthDate.
					// Otherwise an empty string is passed, so the btJ() template keeps its
					// position for the date.
					bool hasBirthDate = passport != null && passport.BirthDate.HasValue;
					text += string.Format(global::App.Resources.StringTable.btJ(), debtorFamilyModel.Lastname, debtorFamilyModel.Firstname, debtorFamilyModel.Middlename, hasBirthDate ? debtorFamilyModel.Passport.BirthDate.Value.ToString(global::App.Resources.StringTable.ci()) : string.Empty);
				}
			}
			finally
			{
				if (enumerator != null)
				{
					enumerator.Dispose();
				}
			}
			return text;
		}

		/// <summary>
		/// Builds the owner name from the first Items() row. The e and F parts fall back to the
		/// StringTable.aOe() text when they are null or empty. Returns an empty string when there
		/// are no item rows.
		/// </summary>
		protected string GetOwnerFullName(bool QForRegister = false)
		{
			string text;
			string text2;
			string result;
			global::DataSync.DebtorTable.DebtorRow eoi;
			if (this.Items().A.ao > 0)
			{
				text = string.Empty;
				eoi = this.Items().A[0];
				if (Operators.CompareString(eoi.e, null, false) == 0 | Operators.CompareString(eoi.e, string.Empty, false) == 0)
				{
					text2 = global::App.Resources.StringTable.aOe();
				}
				else
				{
					text2 = eoi.e;
				}
				string value;
				if (Operators.CompareString(eoi.F, null, false) == 0 | Operators.CompareString(eoi.F, string.Empty, false) == 0)
				{
					value = global::App.Resources.StringTable.aOe();
				}
				else
				{
					value = eoi.F;
				}
				// The short form aiB plus e is used only when the row's az() check is false and G
				// equals 2. In the other branch the prefix is built and then the
				// formatted person name is appended to it, so the prefix appears only when
				// QForRegister is false.
				if (!eoi.az() && eoi.G == 2)
				{
					text = global::App.Resources.StringTable.aiB() + text2;
				}
				else
				{
					if (!QForRegister)
					{
						// With QForRegister false the prefix is aiB(), then the first item's B
						// from GetFirstItemName, then the d() separator. That call cannot come
						// back empty here, because the row count was already checked.
						text = text + global::App.Resources.StringTable.aiB() + this.GetFirstItemName() + global::App.Resources.StringTable.d();
					}
					text = text + global::AmaCore.TextUtils.FormatPersonName(text2, eoi.f, value);
				}
				eoi = null;
				result = text;
			}
			else
			{
				result = string.Empty;
			}
			return result;
		}

		/// <summary>
		/// Loads the contact for roleId and returns one field of its first row, chosen by matching
		/// FieldName against the StringTable selectors in order. The first match wins. A FieldName
		/// that matches no selector, or a key with no contact row, gives an empty string.
		/// </summary>
		protected string GetRowFieldValue(Guid roleId, string FieldName, bool QForSudInCaseSum = false)
		{
			global::CreditorRegistry.BankContactCollection val = global::DataAccess.AddressRepository.LoadByKey(roleId, (IDbTransaction)null, (IDbConnection)null);
			string result;
			if (val.A.ab > 0)
			{
				string text = string.Empty;
				global::CreditorRegistry.BankContactCollection.ContactRow esb = val.A[0];
				string fieldName = FieldName;
				if (Operators.CompareString(fieldName, global::App.Resources.StringTable.btj(), false) == 0)
				{
					text = esb.b;
				}
				else if (Operators.CompareString(fieldName, global::App.Resources.StringTable.btK(), false) == 0)
				{
					text = esb.b;
					if (esb.a == global::App.Data4.RecordHelper.GetEnumGuid(global::App.Data4.RecordHelper.CreditorGroup.Person2))
					{
						text = text + global::App.Resources.StringTable.d() + esb.B;
						if (!esb.ae())
						{
							text = text + global::App.Resources.StringTable.d() + esb.C;
						}
					}
				}
				else if (Operators.CompareString(fieldName, global::App.Resources.StringTable.add(), false) == 0)
				{
					// For the add selector, the four parts F, f, G and g are joined.
					// QForSudInCaseSum replaces the leading F with an empty string. IIf evaluates
					// both JoinParts calls before it picks one.
					text = Conversions.ToString(Interaction.IIf(QForSudInCaseSum, global::AmaCore.TextUtils.JoinParts(string.Empty, esb.f, esb.G, esb.g, global::AmaCore.TextUtils.JoinMode.Standard), global::AmaCore.TextUtils.JoinParts(esb.F, esb.f, esb.G, esb.g, global::AmaCore.TextUtils.JoinMode.Standard)));
				}
				else if (Operators.CompareString(fieldName, global::App.Resources.StringTable.adE(), false) == 0)
				{
					text = esb.B;
				}
				else if (Operators.CompareString(fieldName, global::App.Resources.StringTable.ade(), false) == 0)
				{
					text = esb.C;
				}
				else if (Operators.CompareString(fieldName, global::App.Resources.StringTable.adF(), false) == 0)
				{
					text = esb.F;
				}
				else if (Operators.CompareString(fieldName, global::App.Resources.StringTable.adf(), false) == 0)
				{
					text = esb.f;
				}
				else if (Operators.CompareString(fieldName, global::App.Resources.StringTable.adG(), false) == 0)
				{
					text = esb.G;
				}
				else if (Operators.CompareString(fieldName, global::App.Resources.StringTable.adg(), false) == 0)
				{
					text = esb.g;
				}
				else if (Operators.CompareString(fieldName, global::App.Resources.StringTable.adH(), false) == 0)
				{
					text = esb.D;
				}
				else if (Operators.CompareString(fieldName, global::App.Resources.StringTable.adh(), false) == 0)
				{
					text = esb.d;
				}
				else if (Operators.CompareString(fieldName, global::App.Resources.StringTable.adI(), false) == 0)
				{
					text = esb.E;
				}
				else if (Operators.CompareString(fieldName, global::App.Resources.StringTable.adi(), false) == 0)
				{
					text = esb.i;
				}
				else if (Operators.CompareString(fieldName, global::App.Resources.StringTable.adJ(), false) == 0)
				{
					text = esb.J;
				}
				else if (Operators.CompareString(fieldName, global::App.Resources.StringTable.BvN(), false) == 0)
				{
					text = esb.N;
				}
				else if (Operators.CompareString(fieldName, global::App.Resources.StringTable.btk(), false) == 0)
				{
					if (esb.b.IndexOf(global::App.Resources.StringTable.btL()) != -1)
					{
						text = esb.b.Replace(global::App.Resources.StringTable.btL(), global::App.Resources.StringTable.ao()).Trim();
					}
					if (esb.b.IndexOf(global::App.Resources.StringTable.btl()) != -1)
					{
						text = esb.b.Replace(global::App.Resources.StringTable.btl(), global::App.Resources.StringTable.ao()).Trim();
					}
				}
				esb = null;
				result = text;
			}
			else
			{
				result = string.Empty;
			}
			return result;
		}

		/// <summary>
		/// Returns ani() when the first manager row's Column05 is true, anJ() when it is false, and
		/// an empty string when there are no managers.
		/// </summary>
		protected string GetSalutation()
		{
			string result;
			if (this.Taxes().Managers.aM > 0)
			{
				string text = global::App.Resources.StringTable.ani();
				if (!this.Taxes().Managers[0].Column05)
				{
					text = global::App.Resources.StringTable.anJ();
				}
				result = text;
			}
			else
			{
				result = string.Empty;
			}
			return result;
		}

		/// <summary>
		/// Formats the first manager's name from Column02, Column03 and Column04 (Column04 is
		/// optional). With fullnameToInitials, Column02 = "x", Column04 = "y" and Column03 = "Z"
		/// give "X" + BJ() + "Y" + BJ() + d() + "Z". Column02 must be non-empty after trimming, and
		/// so must Column04 when present, because their first character is indexed. Without the
		/// flag the order is Column03, Column02, then Column04 when present, separated by d().
		/// </summary>
		protected string GetAbbreviatedName(bool fullnameToInitials = false)
		{
			global::CreditorRegistry.ManagerDataSet.ManagerRow val;
			string result;
			if (this.Taxes().Managers.aM <= 0)
			{
				result = string.Empty;
			}
			else
			{
				string text = string.Empty;
				val = this.Taxes().Managers[0];
				if (fullnameToInitials)
				{
					text = Conversions.ToString(val.Column02.Trim().ToUpper()[0]) + global::App.Resources.StringTable.BJ();
					if (!val.IsColumn04Null())
					{
						text = text + Conversions.ToString(val.Column04.Trim().ToUpper()[0]) + global::App.Resources.StringTable.BJ();
					}
					text = text + global::App.Resources.StringTable.d() + val.Column03;
				}
				else
				{
					text = text + val.Column03 + global::App.Resources.StringTable.d() + val.Column02;
					if (!val.IsColumn04Null())
					{
						text = text + global::App.Resources.StringTable.d() + val.Column04;
					}
				}
				val = null;
				result = text;
			}
			return result;
		}

		/// <summary>
		/// Returns the first manager's full name in the genitive case when UseProxyCredentials is
		/// on, and an empty string otherwise. Managers[0] is read without a count check, so at
		/// least one manager row must exist when the flag is on.
		/// </summary>
		protected string GetGenitiveName()
		{
			string result;
			if (global::AmaCore.AppConfig.k().UseProxyCredentials)
			{
				result = global::PersonalPropertyReports.DeclensionExtensions.DeclineFullName(global::DataSync.FioDeclension.Decline(this.Taxes().Managers[0]), OBVEVO.Domain.Declension.Padezh.Genitive);
			}
			else
			{
				result = string.Empty;
			}
			return result;
		}

		/// <summary>
		/// Same as GetGenitiveName but in the dative case. It has the same requirement of a manager
		/// row when UseProxyCredentials is on.
		/// </summary>
		protected string GetDativeName()
		{
			string result;
			if (global::AmaCore.AppConfig.k().UseProxyCredentials)
			{
				result = global::PersonalPropertyReports.DeclensionExtensions.DeclineFullName(global::DataSync.FioDeclension.Decline(this.Taxes().Managers[0]), OBVEVO.Domain.Declension.Padezh.Dative);
			}
			else
			{
				result = string.Empty;
			}
			return result;
		}

		/// <summary>
		/// Same as GetGenitiveName but in the ablative case. It has the same requirement of a
		/// manager row when UseProxyCredentials is on.
		/// </summary>
		protected string GetAblativeName()
		{
			string result;
			if (global::AmaCore.AppConfig.k().UseProxyCredentials)
			{
				result = global::PersonalPropertyReports.DeclensionExtensions.DeclineFullName(global::DataSync.FioDeclension.Decline(this.Taxes().Managers[0]), OBVEVO.Domain.Declension.Padezh.Ablative);
			}
			else
			{
				result = string.Empty;
			}
			return result;
		}

		/// <summary>
		/// Chooses the name columns of the first manager by the kind code in Column29. Kind 0 joins
		/// Column07, Column06, Column08 and Column09. Kind 1 joins Column22, Column21, Column23 and
		/// Column24. Kind 2 uses Column25 alone. QForSudInCaseSum adds a per-kind prefix: btM(),
		/// btm() or btN(). Any other kind code gives an empty string.
		/// </summary>
		protected string GetNameByKind(bool QForSudInCaseSum = false)
		{
			global::CreditorRegistry.ManagerDataSet.ManagerRow val;
			string result;
			if (this.Taxes().Managers.aM <= 0)
			{
				result = string.Empty;
			}
			else
			{
				string text = string.Empty;
				val = this.Taxes().Managers[0];
				switch (val.Column29)
				{
				case 0:
					text = Conversions.ToString(Operators.AddObject(Interaction.IIf(QForSudInCaseSum, global::App.Resources.StringTable.btM(), string.Empty), global::AmaCore.TextUtils.JoinParts(val.Column07, val.Column06, val.Column08, val.Column09, global::AmaCore.TextUtils.JoinMode.Standard)));
					break;
				case 1:
					text = Conversions.ToString(Operators.AddObject(Interaction.IIf(QForSudInCaseSum, global::App.Resources.StringTable.btm(), string.Empty), global::AmaCore.TextUtils.JoinParts(val.Column22, val.Column21, val.Column23, val.Column24, global::AmaCore.TextUtils.JoinMode.Standard)));
					break;
				case 2:
					text = Conversions.ToString(Operators.AddObject(Interaction.IIf(QForSudInCaseSum, global::App.Resources.StringTable.btN(), string.Empty), val.Column25));
					break;
				}
				val = null;
				result = text;
			}
			return result;
		}

		/// <summary>
		/// Prefers the trimmed Column25 of the first manager. When that column is null or blank, it
		/// falls back to joining Column07, Column06, Column08 and Column09.
		/// </summary>
		protected string GetDisplayName()
		{
			global::CreditorRegistry.ManagerDataSet.ManagerRow val;
			string text;
			string result;
			if (((IEnumerable<global::CreditorRegistry.ManagerDataSet.ManagerRow>)this.Taxes().Managers).Any())
			{
				val = this.Taxes().Managers[0];
				text = string.Empty;
				if (!val.IsColumn25Null())
				{
					text = val.Column25.Trim();
				}
				if (string.IsNullOrEmpty(text))
				{
					text = global::AmaCore.TextUtils.JoinParts(val.Column07, val.Column06, val.Column08, val.Column09, global::AmaCore.TextUtils.JoinMode.Standard);
				}
				result = text;
			}
			else
			{
				result = string.Empty;
			}
			return result;
		}

		/// <summary>
		/// Returns the first manager's Column10. The btn() default is used both when the column is
		/// null and when there are no manager rows, so this helper never returns an empty string on
		/// its own.
		/// </summary>
		protected string GetNominativeText()
		{
			string text;
			global::CreditorRegistry.ManagerDataSet.ManagerRow val;
			string result;
			if (this.Taxes().Managers.aM > 0)
			{
				text = string.Empty;
				val = this.Taxes().Managers[0];
				if (!val.IsColumn10Null())
				{
					text = val.Column10;
				}
				else
				{
					text = global::App.Resources.StringTable.btn();
				}
				val = null;
				result = text;
			}
			else
			{
				result = global::App.Resources.StringTable.btn();
			}
			return result;
		}

		/// <summary>
		/// Uses the r key of the first Items() row as the contact key and returns that contact's
		/// btK combination from GetRowFieldValue. This happens only when Bw() is false on that row.
		/// </summary>
		protected string GetPrimaryAddresseeName()
		{
			string result;
			if (this.Items().A.ao > 0 && !this.Items().A[0].Bw())
			{
				result = this.GetRowFieldValue(this.Items().A[0].r, global::App.Resources.StringTable.btK(), false);
			}
			else
			{
				result = string.Empty;
			}
			return result;
		}

		/// <summary>
		/// Takes the first Loans() row and, when its Column05 is not null, returns field b of the
		/// contact keyed by its IdentifierValue2. No loan row, or a null Column05, gives an empty
		/// string.
		/// </summary>
		public string GetRecipientName()
		{
			global::CreditorRegistry.ManagerProcedureDataSet.ManagerProcedureRow val;
			if (this.Loans().A.au > 0)
			{
				val = this.Loans().A[0];
				if (!val.IsColumn05Null())
				{
					return this.GetRowFieldValue(val.IdentifierValue2, global::App.Resources.StringTable.btj(), false);
				}
				val = null;
			}
			return string.Empty;
		}

		/// <summary>
		/// Declines the GetRecipientName result into the genitive case. An empty name is passed to
		/// DeclinePhrase as it is.
		/// </summary>
		protected string GetRecipientNameGenitive()
		{
			return global::AmaCore.TextUtils.DeclinePhrase(this.GetRecipientName(), OBVEVO.Domain.Declension.Padezh.Genitive);
		}

		protected string GetRecipientNameAblative()
		{
			return global::AmaCore.TextUtils.DeclinePhrase(this.GetRecipientName(), OBVEVO.Domain.Declension.Padezh.Ablative);
		}

		protected string GetRecipientNamePrepositional()
		{
			return global::AmaCore.TextUtils.DeclinePhrase(this.GetRecipientName(), OBVEVO.Domain.Declension.Padezh.PrepositionalNoPreposition);
		}

		/// <summary>
		/// Returns the joined F, f, G and g parts of the recipient contact. The leading F part is
		/// dropped only when kindid equals GuidFromLong(10005).
		/// </summary>
		protected string GetRecipientSalutation(Guid kindid)
		{
			global::CreditorRegistry.ManagerProcedureDataSet.ManagerProcedureRow val;
			if (this.Loans().A.au > 0)
			{
				val = this.Loans().A[0];
				if (!val.IsColumn05Null())
				{
					return this.GetRowFieldValue(val.IdentifierValue2, global::App.Resources.StringTable.add(), kindid == global::AmaCore.CommonHelpers.GuidFromLong(10005L));
				}
				val = null;
			}
			return string.Empty;
		}

		/// <summary>
		/// Returns the recipient contact's b with the btL() or btl() marker removed, as described
		/// for the btk selector in GetRowFieldValue.
		/// </summary>
		protected string GetRecipientCaption()
		{
			global::CreditorRegistry.ManagerProcedureDataSet.ManagerProcedureRow val;
			if (this.Loans().A.au > 0)
			{
				val = this.Loans().A[0];
				if (!val.IsColumn05Null())
				{
					return this.GetRowFieldValue(val.IdentifierValue2, global::App.Resources.StringTable.btk(), false);
				}
				val = null;
			}
			return string.Empty;
		}

		/// <summary>
		/// Loads the contact for addressId and returns an empty string when there is none. The name
		/// starts from the first GetRowString column. Each further non-empty column is folded in
		/// with the bI() format, so parts "P", "Q" and "" give Format(bI, "P", "Q"). nameOnly
		/// returns just this name and takes precedence over withAddress. Otherwise the name is
		/// wrapped in aCO() and aCo(), then aDw() or aDX() is added, then the joined address parts,
		/// then aB() closes it when withAddress is true.
		/// </summary>
		public static string FormatAddress(Guid addressId, bool withAddress = true, bool nameOnly = false)
		{
			StringBuilder stringBuilder = new StringBuilder();
			global::CreditorRegistry.BankContactCollection val = global::DataAccess.AddressRepository.LoadByKey(addressId, (IDbTransaction)null, (IDbConnection)null);
			string result;
			if (val.A.ab == 0)
			{
				result = string.Empty;
			}
			else
			{
				global::CreditorRegistry.BankContactCollection.ContactRow esb = val.A[0];
				string person = global::App.Data4.RecordHelper.GetRowString((DataRow)esb, global::App.Resources.StringTable.LocalText704(), global::App.Data4.RecordHelper.h.c);
				string person2 = global::App.Data4.RecordHelper.GetRowString((DataRow)esb, global::App.Resources.StringTable.LocalText705(), global::App.Data4.RecordHelper.h.c);
				string text = global::App.Data4.RecordHelper.GetRowString((DataRow)esb, global::App.Resources.StringTable.LocalText706(), global::App.Data4.RecordHelper.h.c);
				string text2 = person;
				if (!string.IsNullOrEmpty(person2))
				{
					text2 = string.Format(global::App.Resources.StringTable.bI(), text2, person2);
				}
				if (!string.IsNullOrEmpty(text))
				{
					text2 = string.Format(global::App.Resources.StringTable.bI(), text2, text);
				}
				if (nameOnly)
				{
					result = text2;
				}
				else
				{
					stringBuilder.Append(global::App.Resources.StringTable.aCO()).Append(text2).Append(global::App.Resources.StringTable.aCo());
					if (withAddress)
					{
						stringBuilder.Append(global::App.Resources.StringTable.aDw());
					}
					else
					{
						stringBuilder.Append(global::App.Resources.StringTable.aDX());
					}
					stringBuilder.Append(global::AmaCore.TextUtils.JoinParts(esb.F, esb.f, esb.G, esb.g, global::AmaCore.TextUtils.JoinMode.Standard));
					if (withAddress)
					{
						stringBuilder.Append(global::App.Resources.StringTable.aB());
					}
					result = stringBuilder.ToString();
				}
			}
			return result;
		}

		/// <summary>
		/// Lists the paid items, numbered, and appends their total. Loans().A[0] is read without a
		/// count check, so a loan row is required. Only entries dated on or before StartDate, and
		/// on or after the cutoff obj, are listed. Payments() rows come first and
		/// Adjustments().Debtors rows follow. Numbering runs across both lists: three payments and
		/// two adjustments are numbered 1 to 5.
		/// </summary>
		protected internal string BuildPaymentSchedule(DateTime StartDate)
		{
			StringBuilder stringBuilder = new StringBuilder();
			double num = 0.0;
			global::CreditorRegistry.ManagerProcedureDataSet.ManagerProcedureRow a2 = this.Loans().A[0];
			int num2 = 1;
			int num3 = 1000;
			string text = global::App.Resources.StringTable.bHB();
			// With UseAntialiasing off, the divisor becomes 1 and the BQa() format replaces bHB(),
			// so stored amounts are shown unscaled.
			if (!global::AmaCore.AppConfig.k().UseAntialiasing)
			{
				num3 = 1;
				text = global::App.Resources.StringTable.BQa();
			}
			DateTime obj;
			// The cutoff is DateValue1 when Column36 is null and DateValue13 otherwise.
			if (a2.IsColumn36Null())
			{
				obj = a2.DateValue1;
			}
			else
			{
				obj = a2.DateValue13;
			}
			IEnumerator<global::CreditorRegistry.DebtAccount.ItemListRow> enumerator = default;
			double amount;
			try
			{
				enumerator = this.Payments().A.GetEnumerator();
				while (enumerator.MoveNext())
				{
					global::CreditorRegistry.DebtAccount.ItemListRow ewb = enumerator.Current;
					// Payment rows are skipped when Bc() is true, when they are dated after
					// StartDate, when they are dated before the cutoff, or when m is false.
					if (ewb.Bc())
					{
						continue;
					}
					if (DateTime.Compare(ewb.n.Date, StartDate.Date) > 0)
					{
						continue;
					}
					if (!(DateTime.Compare(ewb.n.Date, obj) >= 0 && ewb.m))
					{
						continue;
					}
					stringBuilder.Append(global::App.Resources.StringTable.bRI() + Conversions.ToString(num2) + global::App.Resources.StringTable.BoV());
					stringBuilder.Append(global::App.Resources.StringTable.BpE() + ewb.C + global::App.Resources.StringTable.BoV());
					amount = ewb.e / num3;
					stringBuilder.Append(global::App.Resources.StringTable.BPe() + string.Format(text, amount) + global::App.Resources.StringTable.bqh());
					num += amount;
					num2 = checked(num2 + 1);
				}
			}
			finally
			{
				if (enumerator != null)
				{
					enumerator.Dispose();
				}
			}
			IEnumerator<global::CreditorRegistry.DebtorsDataSet.DebtorsRow> enumerator2 = default;
			try
			{
				enumerator2 = this.Adjustments().Debtors.GetEnumerator();
				while (enumerator2.MoveNext())
				{
					global::CreditorRegistry.DebtorsDataSet.DebtorsRow euf = enumerator2.Current;
					// Adjustment rows need a PaidDate, a date within the same window as the
					// payments, and IsClosed set to true.
					if (euf.IsPaidDateNull())
					{
						continue;
					}
					if (DateTime.Compare(euf.PaidDate.Date, StartDate.Date) > 0)
					{
						continue;
					}
					if (!(DateTime.Compare(euf.PaidDate.Date, obj) >= 0 && euf.IsClosed))
					{
						continue;
					}
					stringBuilder.Append(global::App.Resources.StringTable.bRI() + Conversions.ToString(num2) + global::App.Resources.StringTable.BoV());
					stringBuilder.Append(global::App.Resources.StringTable.BpE() + euf.Code + global::App.Resources.StringTable.BoV());
					amount = euf.Balance / num3;
					stringBuilder.Append(global::App.Resources.StringTable.BPe() + string.Format(text, amount) + global::App.Resources.StringTable.bqh());
					num += amount;
					num2 = checked(num2 + 1);
				}
			}
			finally
			{
				if (enumerator2 != null)
				{
					enumerator2.Dispose();
				}
			}
			stringBuilder.Append(global::App.Resources.StringTable.btO());
			// The total is the sum of the amounts after division, formatted with the same format
			// string that was used for each row.
			stringBuilder.Append(global::App.Resources.StringTable.bto() + string.Format(text, num) + global::App.Resources.StringTable.bqg());
			return stringBuilder.ToString();
		}

		/// <summary>
		/// Produces one notice for each entry in the creditor register for legalCaseId. When the
		/// register is empty it produces a single fallback notice. The method returns an empty
		/// string when no contact exists for legalCaseId or when no procedure rows exist. The
		/// ProcedureService result is checked for rows before index 0 is read.
		/// </summary>
		public string BuildPaymentDetailsReport(Guid legalCaseId)
		{
			StringBuilder stringBuilder = new StringBuilder();
			// Loads the procedures for abjx. With no procedure rows, nothing is built.
			global::CreditorRegistry.ManagerProcedureDataSet val = global::DataSync.ProcedureService.LoadByIdentifier(this.abjx);
			if (val.A.au == 0)
			{
				return string.Empty;
			}
			// The contract code is lowercased once and reused in every notice's closing block.
			string contractCode = this.GetContractCode().ToLower();
			// The b field of the first procedure's IdentifierValue2 contact fills the second slot
			// of each notice header. It stays empty when that contact has no row.
			global::CreditorRegistry.BankContactCollection val2 = global::DataAccess.AddressRepository.LoadByKey(val.A[0].IdentifierValue2, (IDbTransaction)null, (IDbConnection)null);
			string text2 = string.Empty;
			if (val2.A.ab > 0)
			{
				text2 = val2.A[0].b;
			}
			global::CreditorRegistry.BankContactCollection val3 = global::DataAccess.AddressRepository.LoadByKey(legalCaseId, (IDbTransaction)null, (IDbConnection)null);
			string text3 = global::App.Resources.StringTable.BJ();
			long kindCode = global::AmaCore.CommonHelpers.GuidToLong(this.abju);
			// The closing word text3 is BJ() by default. It switches to btP() for kind codes
			// 10550, 10551 and 10597 to 10600, which are taken from abju.
			if (kindCode == 10550L || kindCode == 10551L || (kindCode >= 10597L && kindCode <= 10600L))
			{
				text3 = global::App.Resources.StringTable.btP();
			}
			if (val3.A.ab > 0)
			{
				global::CreditorRegistry.BankContactCollection.ContactRow esb = val3.A[0];
				string text4;
				string text5;
				// For the Person2 group, the header name is the formatted person name with a
				// suffix chosen by flag c, and text5 is that name declined into the genitive.
				// Other groups use b for both.
				if (esb.a == global::App.Data4.RecordHelper.GetEnumGuid(global::App.Data4.RecordHelper.CreditorGroup.Person2))
				{
					text4 = string.Format(global::App.Resources.StringTable.btp(), global::AmaCore.TextUtils.FormatPersonName(esb.B, esb.C, esb.b), RuntimeHelpers.GetObjectValue(Interaction.IIf(esb.c, global::App.Resources.StringTable.ao(), global::App.Resources.StringTable.LocalText538())));
					text5 = global::PersonalPropertyReports.TitleDeclensionFormatter.A(global::AmaCore.TextUtils.FormatPersonName(esb.B, esb.C, esb.b), OBVEVO.Domain.Declension.Padezh.Genitive, !esb.c);
				}
				else
				{
					text4 = string.Format(global::App.Resources.StringTable.btQ(), esb.b);
					text5 = esb.b;
				}
				if (val.A.au > 0)
				{
					global::CreditorRegistry.CreditorRegistryDataSet registry = new global::CreditorRegistry.CreditorRegistryDataSet();
					// Fills the creditor register for this abjx and legalCaseId. Each remaining
					// row produces one notice, and an empty register produces the single fallback
					// notice in the else branch.
					global::DataAccess.AmountQueries.FetchEntity(this.abjx, legalCaseId, registry);
					if (registry.a.aZ > 0)
					{
						IEnumerator<global::CreditorRegistry.CreditorRegistryDataSet.CreditorRegistryRow> enumerator = default;
						try
						{
							enumerator = registry.a.GetEnumerator();
							while (enumerator.MoveNext())
							{
								global::CreditorRegistry.CreditorRegistryDataSet.CreditorRegistryRow row = enumerator.Current;
								// Rows are skipped when their status is 50, when their status is
								// 3, 10, 43 or 44 with priority 3, or when their status is in the
								// range 11 to 15.
								if (row.StatusCode == 50)
								{
									continue;
								}
								if ((row.StatusCode == 3 || row.StatusCode == 10 || row.StatusCode == 43 || row.StatusCode == 44) && row.Priority == 3)
								{
									continue;
								}
								if (row.StatusCode == 11 || row.StatusCode == 12 || row.StatusCode == 13 || row.StatusCode == 14 || row.StatusCode == 15)
								{
									continue;
								}
								string reason = string.Empty;
								// Combined rows have Column03 present and a status of 41 to 44.
								// They use the single bts() template, which carries the fee, in
								// place of the btr() and btS() pair.
								bool isCombined = !row.IsColumn03Null() && (row.StatusCode == 41 || row.StatusCode == 42 || row.StatusCode == 43 || row.StatusCode == 44);
								// Only statuses 1, 2, 3 and 10 set a reason, so other statuses
								// fill the reason slot with an empty string. For status 3 the text
								// depends on whether HasDefaultDebtor finds a default debtor for
								// abks.
								switch (row.StatusCode)
								{
								case 1:
									reason = global::App.Resources.StringTable.BZz();
									break;
								case 2:
									reason = global::App.Resources.StringTable.BzA();
									break;
								case 3:
									if (global::DataAccess.DebtorRepository.HasDefaultDebtor(this.abks, (IDbTransaction)null))
									{
										reason = global::App.Resources.StringTable.BzB();
									}
									else
									{
										reason = global::App.Resources.StringTable.Bza();
									}
									break;
								case 10:
									reason = global::App.Resources.StringTable.Bza();
									break;
								}
								// The separator is written only between notices, never before the
								// first one.
								if (stringBuilder.Length > 0)
								{
									stringBuilder.Append(global::App.Resources.StringTable.CachedString745());
								}
								string createdText = global::App.Resources.StringTable.aOy();
								if (!row.IsColumn51Null())
								{
									createdText = row.CreatedDate.ToShortDateString();
								}
								string address = row.Address;
								// An address that matches the btq() pattern gets Ti() appended.
								// The blank check that follows replaces an empty or whitespace
								// address with btR().
								if (Regex.IsMatch(address, global::App.Resources.StringTable.btq()))
								{
									address += global::App.Resources.StringTable.Ti();
								}
								// The plural form for the fee count is chosen from the three
								// CachedString993 to CachedString995 variants according to Fee2.
								string pluralText = global::AmaCore.TextUtils.SelectPluralForm(row.Fee2, new string[] { global::App.Resources.StringTable.CachedString993(), global::App.Resources.StringTable.CachedString994(), global::App.Resources.StringTable.CachedString995() });
								if (string.IsNullOrWhiteSpace(address))
								{
									address = global::App.Resources.StringTable.btR();
								}
								if (!isCombined)
								{
									stringBuilder.AppendFormat(global::App.Resources.StringTable.btr(), text4, text2, reason);
									stringBuilder.AppendFormat(global::App.Resources.StringTable.btS(), global::AmaCore.CommonHelpers.DecimalToText(row.Fee2), pluralText);
								}
								else
								{
									stringBuilder.AppendFormat(global::App.Resources.StringTable.bts(), new object[] { text4, text2, global::AmaCore.CommonHelpers.DecimalToText(row.Fee2), pluralText });
								}
								stringBuilder.AppendFormat(global::App.Resources.StringTable.btT(), address, row.Title2);
								stringBuilder.Append(global::App.Resources.StringTable.CachedString745());
								stringBuilder.AppendFormat(global::App.Resources.StringTable.btt(), new object[] { createdText, contractCode, text5, text3 });
							}
						}
						finally
						{
							if (enumerator != null)
							{
								enumerator.Dispose();
							}
						}
					}
					else
					{
						// The fallback notice for an empty register has no reason, fee or creation
						// date. Its closing block btv() takes only the contract code, text5 and
						// text3.
						stringBuilder.AppendFormat(global::App.Resources.StringTable.btU(), text4, text2);
						stringBuilder.Append(global::App.Resources.StringTable.btu());
						stringBuilder.Append(global::App.Resources.StringTable.btV());
						stringBuilder.Append(global::App.Resources.StringTable.CachedString745());
						stringBuilder.AppendFormat(global::App.Resources.StringTable.btv(), contractCode, text5, text3);
					}
				}
			}
			return stringBuilder.ToString();
		}

		/// <summary>
		/// The reference date is DateValue5 of the first loan row when that row exists and Column03
		/// is not null, and BaseDate() otherwise. The result is the AmountQueries amount minus the
		/// LedgerRepository amount for the same property, codes and date.
		/// </summary>
		public double CalculateBalance(Guid property)
		{
			global::CreditorRegistry.ManagerProcedureDataSet val = this.Loans();
			DateTime dateTime = abjr.GetTimestamp();
			if (val.A.au > 0 && !val.A[0].IsColumn03Null())
			{
				dateTime = val.A[0].DateValue5;
			}
			else
			{
				dateTime = global::AmaCore.CommonHelpers.BaseDate();
			}
			return global::DataAccess.AmountQueries.GetAmountForPeriodAndType(this.abjx, property, 3, dateTime, 4, 0) - global::DataAccess.LedgerRepository.GetAmountWithFallback(this.abjx, property, 3, dateTime, 4, 0);
		}

		/// <summary>
		/// Counts Payments() rows where o is true and O is false. The non-short-circuit &amp;
		/// evaluates both flags. With no matching rows the result is "0".
		/// </summary>
		protected string CountOverdueItems()
		{
			int num = 0;
			IEnumerator<global::CreditorRegistry.DebtAccount.ItemListRow> enumerator = default;
			try
			{
				enumerator = this.Payments().A.GetEnumerator();
				while (enumerator.MoveNext())
				{
					global::CreditorRegistry.DebtAccount.ItemListRow ewb = enumerator.Current;
					if (ewb.o & !ewb.O)
					{
						num = checked(num + 1);
					}
				}
			}
			finally
			{
				if (enumerator != null)
				{
					enumerator.Dispose();
				}
			}
			return Conversions.ToString(num);
		}

		/// <summary>
		/// Sums E over the same rows that CountOverdueItems counts, and returns the total as text
		/// through Conversions.ToString.
		/// </summary>
		protected string SumOverdueAmounts()
		{
			double num = 0.0;
			IEnumerator<global::CreditorRegistry.DebtAccount.ItemListRow> enumerator = default;
			try
			{
				enumerator = this.Payments().A.GetEnumerator();
				while (enumerator.MoveNext())
				{
					global::CreditorRegistry.DebtAccount.ItemListRow ewb = enumerator.Current;
					if (ewb.o & !ewb.O)
					{
						num += ewb.E;
					}
				}
			}
			finally
			{
				if (enumerator != null)
				{
					enumerator.Dispose();
				}
			}
			return Conversions.ToString(num);
		}
	}
}
