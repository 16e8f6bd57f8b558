/*
 * Reads invoice, contact and summary data by guid and stores or deletes records keyed by a hash of
 * two identity strings. Every write and match goes through ComputeHash, so stored values and
 * checks made by MatchesHash or MatchesIdentity agree only if they use the same two inputs in the
 * same order. All three repositories share the connection passed to the constructor.
 */
using App.Messages;
using App.Resources;
using System;
using System.Data;
using System.Security.Cryptography;
using System.Text;

namespace DataAccess2
{
  public class ControlRecordService
  {
    // Поля
    private readonly IDbConnection connection;
    private readonly LookupRepository lookupRepository;
    private readonly RecordStore2 recordStore;
    private readonly ReportRepository reportRepository;
    
    // Конструктор
    public ControlRecordService(IDbConnection conn)
    {
      connection = conn;
      this.lookupRepository = new LookupRepository(connection);
      this.recordStore = new RecordStore2(connection);
      this.reportRepository = new ReportRepository(connection);
    }
    public Invoice GetHeader(Guid guid)
    {
      Invoice news = null;
      news = this.recordStore.GetRecord(guid);
      // Null is returned only when Reference is null or empty and both IssuedOn and InvoiceNumber
      // lack values. Any one of them being present keeps the record.
      if (string.IsNullOrEmpty(news.Reference))
      {
        if (!news.IssuedOn.HasValue)
        {
          if (!news.InvoiceNumber.HasValue)
          {
            return null;
          }
        }
      }
      return news;
    }
    public Contact GetIdentity(Guid guid)
    {
      Contact news = null;
      news = this.lookupRepository.LoadDetails(guid);
      // A contact with neither GivenName nor FamilyName is treated as absent and returned as null.
      if (!string.IsNullOrEmpty(news.GivenName) || !string.IsNullOrEmpty(news.FamilyName))
      {
        return news;
      }
      return null;
    }
    public bool MatchesIdentity(string status, Contact codeActiveAssignment)
    {
      // GivenName and FamilyName go into the inn and snils slots of the hash, in that order.
      return this.MatchesHash(status, codeActiveAssignment.GivenName, codeActiveAssignment.FamilyName);
    }
    public bool MatchesHash(string status, string inn, string snils)
    {
      // Ordinal string equality, so status must be the same lowercase text that ComputeHash
      // produces.
      return this.ComputeHash(inn, snils) == status;
    }
    public void WriteRecord(Guid msgId, uint bankruptCode, string inn, string snils)
    {
      string hs = this.ComputeHash(inn, snils);

      this.recordStore.Upsert(bankruptCode, hs, msgId);
    }
    public void WriteRecordWithDate(Guid msgId, uint bankruptCode, string inn, string snils, DateTime checkTime)
    {
      string hs = this.ComputeHash(inn, snils);

      this.recordStore.UpsertWithDate(bankruptCode, hs, msgId, checkTime);
    }
    public void WriteDatedRecord(Guid msgId, string inn, string snils, DateTime checkTime)
    {
      string hs = this.ComputeHash(inn, snils);

      this.recordStore.UpsertByNameDate(hs, msgId, checkTime);
    }
    public Address2 GetSummary(Guid bankruptCode)
    {
      return this.reportRepository.LoadRecord(bankruptCode);
    }
    public void DeleteRecord(Guid msgId)
    {
      this.recordStore.DeleteRecord(msgId);
    }

    #region Генераторы хэшей
    /// <summary>
    /// Генерация хэш-кода по ИНН и СНИЛС
    /// </summary>
    private string ComputeHash(string inn, string snils)
    {
      MD5 md5 = MD5.Create();
      System.Text.StringBuilder sBuilder = new StringBuilder();
      // The two values are joined through the aRh() format, UTF-8 encoded and hashed with MD5.
      // Each of the 16 hash bytes is then formatted with bep() and lowercased, in order.
      string stringToHash = string.Format(StringTable.aRh(), inn, snils);
      byte[] bytesToHash = Encoding.UTF8.GetBytes(stringToHash);
      // Loop through each byte of the hashed data 
      // and format each one as a hexadecimal string.
      foreach (byte currByte in md5.ComputeHash(bytesToHash))
      {
        sBuilder.Append(currByte.ToString(StringTable.bep()).ToLower());
      }
      return sBuilder.ToString();
    }
    #endregion
  }
}
