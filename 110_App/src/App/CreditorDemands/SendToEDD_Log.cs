/*
 * Fetches sub-level data from a datamart client, and each fetch first registers the client through
 * AuthStore and stores the outcome in IsActive. Only when registration succeeds and the
 * constructor's fourteenSubLevels flag is true does a request go out, stamped with the current
 * local time formatted by a StringTable pattern. Web errors are logged with a description built by
 * DescribeWebError and ReadResponceContent, other errors are logged with their message, and in
 * every failing case the fetch returns null. The remaining classes hold data, and SubLevelDetails
 * derives Kind by parsing Address as an enum name.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;

using log4net;
using AmaCore;
using App.Calendar2;
using App.Data4;
using App.Efrsb.CreditorReport;
using App.Resources;

namespace App.CreditorDemands
{
  public class SubLevelService
  {
    private readonly gartaro.datamart.Client client;
    private readonly AuthStore authStore;
    private readonly Guid templateId;

    public bool IsActive { get; private set; }

    private string sub_house_num = string.Empty;
    private string comliment_num = string.Empty;
    private string address = string.Empty;
    private bool fourteenSubLevels = true;

    /// <summary>
    /// Creates the client from the configured service URL and the store on the shared connection,
    /// and makes no network call until a fetch runs.
    /// </summary>
    public SubLevelService(Guid templateId, string complimentNum, string address, string subHouseNum, bool fourteenSubLevels)
    {
      this.client = new gartaro.datamart.Client(AppConfig.Instance().ServiceUrl);
      this.authStore = new AuthStore(DbConnectionManager.Connection);
      this.sub_house_num = subHouseNum;
      this.comliment_num = complimentNum;
      this.address = address;
      this.fourteenSubLevels = fourteenSubLevels;
      this.templateId = templateId;
    }

    public gartaro.datamart.Client.SubLevelResponce FetchSubLevel(string fias_id, Guid objectID)
    {      
      gartaro.datamart.Client.SubLevelResponce sublevelResponce = null;
      try
      {
        // Default mode applies only when the sub-house number equals the table's auth-mode value;
        // registration repeats on every call, so IsActive reflects the latest attempt.
        bool isDefaultMode = this.sub_house_num == StringTable.AuthModeValue();
        this.IsActive = this.authStore.TryRegisterClient(this.client, this.templateId, this.comliment_num, this.address, isDefaultMode);

        // When registration fails or fourteenSubLevels is false, nothing is sent and the method
        // returns null.
        if (this.IsActive)
        {
          DateTime time = DateTime.Now;
          if (this.fourteenSubLevels)
          {
            gartaro.datamart.Client.SubLevelInfo info = new gartaro.datamart.Client.SubLevelInfo();
            info.addres = fias_id;
            info.start_date = time.ToString(StringTable.LocalText510());
            sublevelResponce = this.client.SubmitSubLevel(info);
          }
        }
      }
      catch (System.Net.WebException ex)
      {
        // WebException must be caught before the general Exception handler, because a base-type
        // catch placed first would make this one unreachable and not compile.
        log.ErrorFormat(StringTable.LocalText597(), this.DescribeWebError(ex));
      }
      catch (Exception ex)
      {
        log.Error(string.Format(StringTable.LocalText598(), ex.Message), ex);
      }

      return sublevelResponce;
    }    

    /// <summary>
    /// Uses the same registration and gating as FetchSubLevel but requests every sub-level at once
    /// through MigrateSection, returning null when gated off or on any error.
    /// </summary>
    public IDictionary<string, gartaro.datamart.Client.SubLevelBase> FetchAllSubLevels()
    {
      IDictionary<string, gartaro.datamart.Client.SubLevelBase> results = null;
      try
      {
        bool isDefaultMode = this.sub_house_num == StringTable.AuthModeValue();
        this.IsActive = this.authStore.TryRegisterClient(this.client, this.templateId, this.comliment_num, this.address, isDefaultMode);

        if (this.IsActive)
        {
          DateTime time = DateTime.Now;
          if (this.fourteenSubLevels)
          {
            results = this.client.MigrateSection(time.ToString(StringTable.LocalText510()));
          }
        }
        return results;
      }
      catch (System.Net.WebException ex)
      {
        log.ErrorFormat(StringTable.LocalText597(), this.DescribeWebError(ex));
        return results;
      }
      catch (Exception ex)
      {
        log.Error(string.Format(StringTable.LocalText598(), ex.Message), ex);
        return results;
      }
    }

    /// <summary>
    /// возвращает данные вызова API.
    /// </summary> 
    public string DescribeWebError(System.Net.WebException ex)
    {
      // When the request produced no response at all, only the fixed no-response text is returned.
      if (ex.Response != null)
      {
        string responceUrl = ex.Response.ResponseUri.ToString();
        // A status of zero means no HTTP status is known, so both the status line and the body
        // line are left out for non-HTTP responses.
        System.Net.HttpStatusCode statusCode = (System.Net.HttpStatusCode)0;
        string responceMessage = null;
        if (ex.Response is System.Net.HttpWebResponse)
        {
          var responce = (System.Net.HttpWebResponse)ex.Response;
          statusCode = responce.StatusCode;
          // The body is read only when its content type does not contain the excluded type.
          if (!responce.ContentType.Contains(StringTable.ExcludedContentType()))
          {
            responceMessage = this.ReadResponceContent(responce);
          }
        }
        StringBuilder builder = new StringBuilder();
        builder.AppendFormat(StringTable.ResponseUrlFormat(), responceUrl);
        // The body text is appended only together with a known status and only when it is
        // non-empty.
        if (statusCode != 0)
        {
          builder.AppendFormat(StringTable.StatusCodeFormat(), (int)statusCode, statusCode);
          if (!string.IsNullOrEmpty(responceMessage))
          {
            builder.AppendFormat(StringTable.ResponseMessageFormat(), responceMessage);
          }
        }
        return builder.ToString();
      }
      return StringTable.NoResponseText();
    }

    /// <summary>
    /// Reads the whole body as text and returns an empty string when the stream cannot be read or
    /// is already disposed; other exceptions reach the caller.
    /// </summary>
    private string ReadResponceContent(System.Net.HttpWebResponse responce)
    {
      string messageString = string.Empty;

      try
      {
        Stream remoteStream = responce.GetResponseStream();
        if (remoteStream.CanRead)
        {
          using (StreamReader streamReader = new StreamReader(remoteStream))
          {
            messageString = streamReader.ReadToEnd();
          }
        }
        return messageString;
      }
      catch (ObjectDisposedException)
      {
        return string.Empty;
      }
    }

    /// <summary>
    /// One static logger is shared by all instances.
    /// </summary>
    private static readonly ILog log = LogManager.GetLogger(typeof(SubLevelService));
  }

  /// <summary>
  /// Both parts are created on construction, so neither is null unless set so.
  /// </summary>
  internal class SubLevelContainer
  {
    public SubLevelData Record { get; set; } = new SubLevelData();

    public SubLevelDetails Details { get; set; } = new SubLevelDetails();
  }

  internal class SubLevelData
  {
    public Guid SubLevelId { get; set; }

    public Guid OwnerId { get; set; }

    public Guid? LinkedId { get; set; }

    public EEntityType Kind { get; set; }

    public DateTime StartDate { get; set; }

    public DateTime EndDate { get; set; }
  }

  internal class SubLevelDetails
  {
    public string Address { get; set; }

    public EEntityType Kind
    {
      get
      {
        // The parse ignores case and also accepts a numeric string; a null or unmatched Address
        // yields Unknow.
        if (Enum.TryParse(this.Address, true, out EEntityType etype))
          return etype;

        return EEntityType.Unknow;
      }        
    }

    public CourtActKind Category { get; set; }

    /// <summary>
    /// Комментарий
    /// </summary>
    public string Label { get; set; }

    public DateTime? ExpiresAt { get; set; }

    public Guid? ReferenceId { get; set; }
  }
}
