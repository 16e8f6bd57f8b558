/*
 * Builds a UTF-8 XML document of current creditor claims for one procedure and returns it as
 * bytes. CreateXml runs CollectData, which reads the procedure row, the debtor card and the
 * creditor registry, and then runs BuildXml, which serializes the object and checks the output
 * against the OI_TT scheme before the stream is returned. GetCreditors turns registry rows in
 * queues 11 to 15 into creditors, reading each creditor's contact record once and taking claims
 * from GetClaims. GetClaimsHistories then filters each claim's repayments through a confirmation
 * map that is loaded once per procedure.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Xml;
using log4net;
using OBVEVO.CaseBook.Data;
using OBVEVO.CaseBook.DatamartExport.Xml;
using System.Xml.Serialization;
using OBVEVO.CaseBook.ProcedureCashier;

namespace OBVEVO.CaseBook.Xml {
  public class CurrentClaimsInfoBuilder {
    private static readonly ILog _log = LogManager.GetLogger(typeof(CurrentClaimsInfoBuilder));

    /// <summary>
    /// Schema errors and CaseBookException pass through unchanged, so callers can tell them apart.
    /// Any other failure, including one raised inside BuildXml, is wrapped in a plain Exception
    /// with a fixed message and the original as its inner exception.
    /// </summary>
    public Byte[] CreateXml(Guid manprocId) {
      try {
        return BuildXml(CollectData(manprocId)).ToArray();
      }
      catch (Exception ex) {
        if (ex is System.Xml.Schema.XmlSchemaException)
          throw;
        if (ex is CaseBookException)
          throw;
        throw new Exception(String.Format("Ошибка при формировании XML для текущих требований!"), ex);
      }
    }

    /// <summary>
    /// Returns null when the procedure id matches no row, and CreateXml hands that result straight
    /// to BuildXml. Otherwise only the first row is used, and the date stamp comes from the current
    /// local time.
    /// </summary>
    public Оперативно_рабочая_информация_о_текущих_требованиях CollectData(Guid manprocId) {
      var manproc = EftaDomain.Procedures.GetProcInstanceById(manprocId);
      if (manproc.Rows.Count == 0)
          return null;
      var manProcRow = manproc.Rows[0];

      var debtorId = manProcRow.DebtorCardIid;

      // Схема is fixed at "3". A missing court case number stays null here, while
      // GetCreditorContact turns missing values into empty strings.
      var result = new Оперативно_рабочая_информация_о_текущих_требованиях() {
        Схема = "3",
        Информация_на_дату = XMLModelDateHelper.GetDateString(DateTime.Now),
        Должник = GetDebtor(debtorId),
        Номер_судебного_дела = manProcRow.IsCourtCaseNoNull() ? null : manProcRow.CourtCaseNo,
        Тип_процедуры = manProcRow.IcTypeShort,
        Кредиторы = GetCreditors(manprocId)
      };
      return result;
    }

    /// <summary>
    /// Reads the debtor card by id and copies its short name and registration and tax numbers,
    /// keeping database nulls as null. When no card row exists the method still returns a new,
    /// unfilled Должник, so CollectData never gets null here.
    /// </summary>
    public Должник GetDebtor(Guid deptorId) {
      var result = new Должник();

      var debtorTableAdapter = new DebtorCard.DebtorCardDataSetTableAdapters.qrDebtorCardTableAdapter();

      var debtorTable = debtorTableAdapter.GetDataById(deptorId);
      if (debtorTable.Rows.Count > 0) {
        var debtorRow = (DebtorCard.DebtorCardDataSet.qrDebtorCardRow)debtorTable.Rows[0];

        result = new Должник() {
          Наименование = debtorRow.Shortname,
          ОГРН = debtorRow.IsRegNumNull() ? null : debtorRow.RegNum,
          ИНН = debtorRow.IsTaxIdNumNull() ? null : debtorRow.TaxIdNum
        };
      }

      return result;
    }

    /// <summary>
    /// Groups registry rows by TemplateId so that each creditor appears once and collects the
    /// claims of every one of its rows. For example, two rows in queues 11 and 13 with the same
    /// TemplateId give one creditor holding the claims of both rows. Rows outside queues 11 to 15
    /// are ignored. The confirmation map is fetched once here and passed to every GetClaims call.
    /// </summary>
    public Кредитор[] GetCreditors(Guid manprocId) {

      ///  выбрать для процедуры
      var creditorRegistry = GetCreditorRegistryByManProcId(manprocId);

      var creditors = new Dictionary<Guid, Кредитор>();
      var dictAccTransConfirms = CashierTransactions.GetAccTransConfirms(manprocId);

      foreach (var registryRow in creditorRegistry) {
        // находится в одной из групп
        if (registryRow.QueueNo >= 11 && registryRow.QueueNo <= 15) {
          Кредитор creditor = null;
          if (!creditors.ContainsKey(registryRow.TemplateId)) {
            // The contact is read only for the first row of a TemplateId, and later rows reuse the
            // cached creditor. A TemplateId whose lookup returns no rows is not cached, so it is
            // looked up again for each of its rows.
            var contact = SomeData.data.TableCre_Contact_Get(registryRow.TemplateId);

            // When the contact has no rows, creditor stays null and the registry row is skipped.
            if (contact.Rows.Count > 0) {
              creditor = GetCreditorContact(contact[0]);
              creditor.ID_Кредитора = registryRow.TemplateId;
              creditors.Add(registryRow.TemplateId, creditor);
            }
          } else {
            creditor = creditors[registryRow.TemplateId];
          }
          if (creditor == null)
            continue;
          var claims = GetClaims(registryRow, dictAccTransConfirms);
          // Arrays cannot grow, so the existing claims are copied into a list, extended and turned
          // back into an array.
          if (creditor.Требования != null) {
            var creditorClaims = creditor.Требования.ToList();
            creditorClaims.AddRange(claims);
            creditor.Требования = creditorClaims.ToArray();
          } else {
            creditor.Требования = claims.ToArray();
          }
        }
      }

      // Creditors whose rows produced no claims are dropped, so every returned creditor has at
      // least one Требование.
      return creditors.Values.Where(cr => cr.Требования.Length > 0).ToArray();
    }

    /// выбирает требования для процедуры
    private CreRegistryDataSet.CredRegDataSet.РеестрКредиторовПоПроцедуреСЗадолженнойIdDataTable GetCreditorRegistryByManProcId(Guid manProcId) {

      // Loads the registry rows for the procedure. Only rows whose RegistryId equals
      // RegistryChangeId are kept; the others are removed from the table before it is returned.
      var credRegTA = new CreRegistryDataSet
                             .CredRegDataSetTableAdapters
                             .РеестрКредиторовПоПроцедуреСЗадолженнойIdTableAdapter();

      var creditorRegistry = credRegTA.GetData(manProcId);

      // Walks from the last row down, so removing a row does not shift the indexes that are still
      // to be visited.
      for (int i = creditorRegistry.Rows.Count - 1; i >= 0; i--) {
        CreRegistryDataSet
              .CredRegDataSet
              .РеестрКредиторовПоПроцедуреСЗадолженнойIdRow credRegRow
              = (CreRegistryDataSet
                    .CredRegDataSet
                    .РеестрКредиторовПоПроцедуреСЗадолженнойIdRow)creditorRegistry.Rows[i];
        if (credRegRow.RegistryId != credRegRow.RegistryChangeId)
          creditorRegistry.RemoveРеестрКредиторовПоПроцедуреСЗадолженнойIdRow(credRegRow);
      }
      return creditorRegistry;
    }

    /// <summary>
    /// IsOrganization decides the form. Organizations get name, OGRN, INN and a registration
    /// address, and the name falls back from InnerName to Name to an empty string. Persons get
    /// first, last and middle name and no registration address. Every contact gets a mail address
    /// built from the four mail columns. Missing values become empty strings, not null.
    /// </summary>
    public Кредитор GetCreditorContact(DataTemplateSet.DataTemplates.CreContactRow contactRow) {
      var result = new Кредитор();
      if (IsOrganization(contactRow)) {
        result.Организация = new Организация() {
          Наименование = contactRow.IsInnerNameNull() ? (contactRow.IsNameNull() ? string.Empty : contactRow.Name) : contactRow.InnerName,
          ОГРН = contactRow.IsOGRNNull() ? string.Empty : contactRow.OGRN,
          ИНН = contactRow.IsInnNull() ? string.Empty : contactRow.Inn
        };

        var strRegCityId = contactRow.IsRegPostCodeNull() ? string.Empty : contactRow.RegPostCode;
        var strRegArea = contactRow.IsRegDivisionNull() ? string.Empty : contactRow.RegDivision;
        var strRegCity = contactRow.IsRegCityNull() ? string.Empty : contactRow.RegCity;
        var strRegStreet = contactRow.IsRegAddressNull() ? string.Empty : contactRow.RegAddress;

        result.Адрес = DataHelpers.GetFullAddrStr(
           strRegCityId, strRegArea, strRegCity, strRegStreet, AddrMode.Postal);
      } else {
        result.Физическое_лицо = new Физическое_лицо() {
          Имя = contactRow.IsFirstNameNull() ? string.Empty : contactRow.FirstName,
          Фамилия = contactRow.IsNameNull() ? string.Empty : contactRow.Name,
          Отчество = contactRow.IsMiddleNameNull() ? string.Empty : contactRow.MiddleName
        };
      }
      var strMailCityId = contactRow.IsMailAddressNull() ? string.Empty : contactRow.MailAddress;
      var strMailArea = contactRow.IsMailPlaceNull() ? string.Empty : contactRow.MailPlace;
      var strMailCity = contactRow.IsMailCityNull() ? string.Empty : contactRow.MailCity;
      var strMailStreet = contactRow.IsMailFactCityNull() ? string.Empty : contactRow.MailFactCity;

      result.Адрес_почтовых_уведомлений = DataHelpers.GetFullAddrStr(
              strMailCityId, strMailArea, strMailCity, strMailStreet, AddrMode.Postal);



      // Bank details are attached only when at least one of the five bank columns is set; inside
      // the block, the columns that are null become empty strings.
      if (!contactRow.IsBankNull() || !contactRow.IsKorrSchetNull() ||
              !contactRow.IsSchetNull() || !contactRow.IsBankBikNull() ||
              !contactRow.IsUnstructuredRecipientInfoNull()) {
        result.Банковские_реквизиты = new Банковские_реквизиты() {
          Банк = !contactRow.IsBankNull() ? contactRow.Bank : string.Empty,
          Кор_счет = !contactRow.IsKorrSchetNull() ? contactRow.KorrSchet : string.Empty,
          БИК = !contactRow.IsBankBikNull() ? contactRow.BankBik : string.Empty,
          Номер_счета = !contactRow.IsSchetNull() ? contactRow.Schet : string.Empty,
          Неструктурировано = !contactRow.IsUnstructuredRecipientInfoNull() ? contactRow.UnstructuredRecipientInfo : string.Empty
        };
      }
      return result;
    }

    /// <summary>
    /// A missing or empty INN leaves the choice to the counterpart kind: FIZ means a person, any
    /// other kind an organization. A 12-character INN means a person whatever the kind. Any other
    /// length, such as 10 characters, means an organization.
    /// </summary>
    private bool IsOrganization(DataTemplateSet.DataTemplates.CreContactRow contactRow) {
      if (contactRow.IsInnNull() || String.IsNullOrEmpty(contactRow.Inn)) {
        if (contactRow.eCounterpartKindId == CounterpartKinds.ToValue(CounterpartKinds.eCounterpartKind.FIZ))
          return false;
        return true;
      }
      if (contactRow.Inn.Length == 12)
        return false;
      else if (contactRow.eCounterpartKindId == CounterpartKinds.ToValue(CounterpartKinds.eCounterpartKind.FIZ) &&
                contactRow.Inn.Length == 10)
        return true;
      return true;
    }

    /// <summary>
    /// Loads the claim history for the row's RegistryId into a fresh dataset and turns each
    /// HistoryClaims row into a Требование that carries the row's queue. Dates are written as
    /// dd.MM.yyyy and a missing date becomes an empty string, while a missing sum, subtype or basis
    /// becomes null.
    /// </summary>
    public List<Требование> GetClaims(CreRegistryDataSet.CredRegDataSet
                                                  .РеестрКредиторовПоПроцедуреСЗадолженнойIdRow registryRow,
                                        Dictionary<Guid, bool> dictAccTransConfirms) {
      var claims = new List<Требование>();

      var claimsSet = new CreRegistryDataSet.CredRegDataSet();
      CreditorClaims.Fill(registryRow.RegistryId, false, claimsSet, false, false, new DateTime(0), false);
      foreach (
        CreRegistryDataSet.CredRegDataSet.HistoryClaimsRow
          claimRow in claimsSet.HistoryClaims) {
        var claim = new Требование {
          Очередь = GetQueueNo(registryRow.QueueNo),
          Дата_возникновения = claimRow.IsDateOfOriginNull() ?
                                    string.Empty : claimRow.DateOfOrigin.ToString("dd.MM.yyyy"),
          Размер = claimRow.IsSumNull() ? null : claimRow.Sum.ToString(),
          Назначение = claimRow.IsSubtypeNull() ? null : claimRow.Subtype,
          Основание = claimRow.IsBasisNull() ? null : claimRow.Basis,
          Погашения = GetClaimsHistories(claimRow, dictAccTransConfirms)
        };
        claims.Add(claim);
      }

      return claims;
    }


    /// <summary>
    /// Maps queues 11 to 15 onto "1" to "5", so 13 becomes "3". Any other value also gives "1",
    /// although GetCreditors only passes 11 to 15.
    /// </summary>
    private string GetQueueNo(int queue) {
      switch (queue) {
        case 11:
          return "1";
        case 12:
          return "2";
        case 13:
          return "3";
        case 14:
          return "4";
        case 15:
          return "5";
        default:
          return "1";
      }
    }
    /// <summary>
    /// Skips a repayment only when its transaction id is in the map with the value false. A
    /// repayment with no transaction id, with an id missing from the map, or with an id mapped to
    /// true is exported.
    /// </summary>
    public Погашение[] GetClaimsHistories(CreRegistryDataSet.CredRegDataSet
                                                            .HistoryClaimsRow claimRow,
                                              Dictionary<Guid, bool> dictAccTransConfirms) {
      var histories = new List<Погашение>();
      foreach (var claimHist in ClaimRepayments.GetByClaimId(claimRow.Id).HigherClaims) {
        if (claimHist.IsTransactionIdNull() || !dictAccTransConfirms.ContainsKey(claimHist.TransactionId) ||
          dictAccTransConfirms[claimHist.TransactionId]) {
          var history = new Погашение {
            Дата = claimHist.IsDateNull() ?
                           string.Empty : claimHist.Date.ToString("dd.MM.yyyy"),
            Сумма = claimHist.Sum.ToString(),
            Реквизиты = claimHist.IsReesterCommentNull() ? null : claimHist.ReesterComment
          };
          histories.Add(history);
        }
      }
      return histories.ToArray();
    }

    /// <summary>
    /// Writes indented output with "\n" line breaks and an XML declaration, in UTF-8 without a
    /// byte-order mark. The writer is disposed before the stream is rewound, so all output is
    /// flushed before validation reads it.
    /// </summary>
    public static MemoryStream BuildXml(Оперативно_рабочая_информация_о_текущих_требованиях data) {
      var settings = new XmlWriterSettings() {
        Indent = true,
        NewLineChars = "\n",
        OmitXmlDeclaration = false,
        Encoding = new UTF8Encoding(false)
      };
      XmlSerializer xmlSerializer = new XmlSerializer(data.GetType());

      MemoryStream fout = new MemoryStream();

      using (var writer = XmlWriter.Create(fout, settings))
        xmlSerializer.Serialize(writer, data);

      fout.Position = 0;
      Validate(fout, data);
      // Rewinds again after validation has read the stream, so callers that read it start at the
      // beginning. MemoryStream.ToArray in CreateXml copies the whole buffer whatever the
      // position.
      fout.Position = 0;

      return fout;
    }

    /// <summary>
    /// Any exception from the validator reaches BuildXml's caller unchanged.
    /// </summary>
    private static void Validate(Stream xmlStream, Оперативно_рабочая_информация_о_текущих_требованиях xmlData) {
      var validator = new OperatingInfoXmlValidator();
      validator.Validate(xmlStream, XmlValidationScheme.OI_TT);
    }
  }
}
