/*
 * Maps person and member data between repository row types and the MeetingRecord and MemberRecord
 * models, scoped to one owner id. Reads go through DataRepository or RecordStore and then pass
 * through ToPerson or ToRecord. Writes build a one-row set through ToPersonRecord or ToRecordSet
 * before handing it to the store. Both directions share the same encodings: IsActive is stored as
 * primaryTypeId or secondaryTypeId, the registration date travels inside the email text, and
 * phone, fax and comment share one space-separated field. ParseChangeLog is separate: it turns
 * free text into dated control-type entries.
 */
using AmaCore;
using App.Messages;
using App.Resources;
using OBVEVO.Domain.ControlPerson;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;

namespace DataAccess2
{
  public class ControlPersonRepository
  {
    /// <summary>
    /// Passed as the count argument to every limited RecordStore search in this class.
    /// </summary>
    private const int POST_COUNT = 10;

    private readonly System.Guid ownerId;
    private readonly DataRepository dataRepository;
    private readonly RecordStore recordStore;

    /// <summary>
    /// These ids are parsed from StringTable text when each instance is constructed. new Guid
    /// throws FormatException if the text is not a valid GUID. The type ids encode
    /// MemberRecord.IsActive: primary means true and secondary means false.
    /// </summary>
    private readonly System.Guid primaryTypeId = new System.Guid(StringTable.LocalText654());
    private readonly System.Guid secondaryTypeId = new System.Guid(StringTable.cBj());
    private readonly System.Guid sourceId = new System.Guid(StringTable.cAl());
    public ControlPersonRepository(System.Data.IDbConnection conn, System.Guid id)
    {
      this.ownerId = id;
      this.dataRepository = new DataRepository(conn);
      this.recordStore = new RecordStore(conn);
    }
    public int CountPersons()
    {
      return this.dataRepository.GetCount(this.ownerId);
    }
    public IList<MeetingRecord> GetPersons()
    {
      ControlPersonRecord ctx = this.dataRepository.LoadFiltered(this.ownerId);
      return this.ToPersons(ctx);
    }
    public IList<MeetingRecord> GetAllPersons()
    {
      ControlPersonRecord ctx = this.dataRepository.LoadById(this.ownerId);
      return this.ToPersons(ctx);
    }
    /// <summary>
    /// Builds a key-to-label map. Primary-type rows get a label formatted from field a and the
    /// first characters of B and b, and any other row uses a alone.
    /// </summary>
    public IDictionary<int, string> GetPersonDescriptions()
    {
      ControlPersonRecord types = this.dataRepository.LoadByKey(this.ownerId);
      Dictionary<int, string> ctr = new Dictionary<int, string>();
      foreach (ControlPersonRecord.ControlPersonRow data in types.A)
      {
        int key = data.A;
        string value;
        if (data.F == this.primaryTypeId)
        {
          // When B or b is empty, its slot takes StringTable.ao() in place of a formatted first
          // character, and the whole result is trimmed.
          value = string.Format(StringTable.cqI(), data.a, data.B.Length > 0 ? string.Format(StringTable.cT(), data.B[0]) : StringTable.ao(), data.b.Length > 0 ? string.Format(StringTable.cT(), data.b[0]) : StringTable.ao()).Trim();
        }
        else
        {
          value = data.a;
        }
        // When a key appears more than once, the first row's label is kept and later ones are
        // dropped silently, so Dictionary.Add never throws on a duplicate.
        if (!ctr.ContainsKey(key))
        {
          ctr.Add(key, value);
        }
      }
      return ctr;
    }
    public IList<MemberRecord> SearchRecords(string Id)
    {
      ControlRecordSet data = this.recordStore.GetByCode(Id);
      return this.ToRecords(data);
    }
    public IList<MemberRecord> SearchRecordsByCode(string Id)
    {
      ControlRecordSet data = this.recordStore.GetByLabel(Id);
      return this.ToRecords(data);
    }
    /// <summary>
    /// Only the first element is mapped when data.A.S is positive. Otherwise the method returns
    /// null, and callers must handle that.
    /// </summary>
    public MeetingRecord GetPersonById(int Id)
    {
      ControlPersonRecord data = this.dataRepository.LoadByNumber(Id);
      if (data.A.S > 0)
      {
        return this.ToPerson(data.A[0]);
      }
      return null;
    }
    public MeetingRecord GetPersonByKey(Guid Id)
    {
      ControlPersonRecord data = this.dataRepository.LoadByTwoIds(Id, this.ownerId);
      if (data.A.S > 0)
      {
        return this.ToPerson(data.A[0]);
      }
      return null;
    }
    public IList<MeetingRecord> FindPersons(string caseNumber)
    {
      ControlPersonRecord data = this.dataRepository.LoadByName(caseNumber, this.ownerId);
      return this.ToPersons(data);
    }
    public IList<MeetingRecord> FindPersonsByName(string caseNumber)
    {
      ControlPersonRecord data = this.dataRepository.LoadByLabel(caseNumber, this.ownerId);
      return this.ToPersons(data);
    }
    public MemberRecord GetRecordById(Guid Id)
    {
      ControlRecordSet data = this.recordStore.GetById(Id);
      if (data.A.N > 0)
      {
        return this.ToRecord(data.A[0]);
      }
      return null;
    }
    /// <summary>
    /// A member without an Id is rejected before any mapping, so every stored person row carries a
    /// member id.
    /// </summary>
    public void InsertPerson(MeetingRecord save)
    {
      if (!save.Member.Id.HasValue)
      {
        throw new ArgumentNullException(StringTable.cqi());
      }
      {
        ControlPersonRecord data = this.ToPersonRecord(save);
        this.dataRepository.SaveInserted(data);
      }
    }
    /// <summary>
    /// The new id is written back into the caller's MemberRecord before mapping, so the caller sees
    /// the assigned id as well as getting it back.
    /// </summary>
    public Guid CreateRecord(MemberRecord save)
    {
      Guid id = Guid.NewGuid();
      save.Id = id;
      ControlRecordSet data = this.ToRecordSet(save);
      this.recordStore.Insert(data);
      return id;
    }
    /// <summary>
    /// Updates require an existing Id. This mirrors CreateRecord, which is the only place here that
    /// assigns one.
    /// </summary>
    public void SaveRecord(MemberRecord save)
    {
      if (!save.Id.HasValue)
      {
        throw new ArgumentNullException(StringTable.cqi());
      }
      {
        ControlRecordSet data = this.ToRecordSet(save);
        this.recordStore.Update(data);
      }
    }
    /// <summary>
    /// The owner and other searches differ only in the type id passed, so they split results by the
    /// same IsActive encoding that ToRecordSet writes.
    /// </summary>
    public IList<MemberRecord> SearchOwnerRecords(string caseNumber)
    {
      ControlRecordSet ctx = this.recordStore.SelectByCodeAndId(caseNumber, this.primaryTypeId, POST_COUNT);
      return this.ToRecords(ctx);
    }
    public IList<MemberRecord> SearchOtherRecords(string caseNumber)
    {
      ControlRecordSet ctx = this.recordStore.SelectByCodeAndId(caseNumber, this.secondaryTypeId, POST_COUNT);
      return this.ToRecords(ctx);
    }
    public IList<MemberRecord> SearchRecordsLimited(string caseNumber)
    {
      ControlRecordSet ctx = this.recordStore.SearchByName(caseNumber, POST_COUNT);
      return this.ToRecords(ctx);
    }
    public IList<MemberRecord> SearchRecordsBySource(string caseNumber)
    {
      ControlRecordSet ctx = this.recordStore.SearchByNameLimited(caseNumber, POST_COUNT);
      return this.ToRecords(ctx);
    }
    public void UpdatePerson(MeetingRecord save)
    {
      if (!save.Member.Id.HasValue)
      {
        throw new ArgumentNullException(StringTable.cqi());
      }
      {
        ControlPersonRecord data = this.ToPersonRecord(save);
        this.dataRepository.SaveUpdated(data);
      }
    }
    public void DeletePerson(int Id)
    {
      this.dataRepository.DeleteByNumber(Id);
    }
    /// <summary>
    /// True when the store's count for the code is at least 1.
    /// </summary>
    public bool RecordExists(string caseNumber)
    {
      return this.recordStore.CountByCode(caseNumber) > 0;
    }
    public IList<MeetingRecord> GetOwnedPersons()
    {
      ControlPersonRecord list = this.dataRepository.LoadDetails(ownerId);
      return this.ToPersons(list);
    }
    private IList<MeetingRecord> ToPersons(ControlPersonRecord ctx)
    {
      List<MeetingRecord> nrs = new List<MeetingRecord>();
      foreach (ControlPersonRecord.ControlPersonRow dto in ctx.A)
      {
        MeetingRecord nr = this.ToPerson(dto);
        nrs.Add(nr);
      }
      return nrs;
    }
    private IList<MemberRecord> ToRecords(ControlRecordSet ctx)
    {
      List<MemberRecord> nrs = new List<MemberRecord>();
      foreach (ControlRecordSet.ControlRecordRow dto in ctx.A)
      {
        MemberRecord nr = this.ToRecord(dto);
        nrs.Add(nr);
      }
      return nrs;
    }
    /// <summary>
    /// Turns one person row into a MeetingRecord together with its nested Member. Nullable columns
    /// are guarded by the row's check methods: when a check returns true, the target is left unset
    /// or given the ao() fallback.
    /// </summary>
    private MeetingRecord ToPerson(ControlPersonRecord.ControlPersonRow dto)
    {
      MeetingRecord nr = new MeetingRecord();
      nr.Number = dto.A;
      nr.Code = dto.i;
      // If the dto.aJ() check is true, CreatedAt becomes DateTime.MinValue rather than staying
      // unset, because it is not nullable here.
      nr.CreatedAt = !dto.aJ() ? dto.J : DateTime.MinValue;
      if (!dto.aK())
      {
        nr.ClosedAt = dto.j;
      }
      nr.Title = dto.K;
      nr.Description = dto.p;
      nr.Remarks = dto.P;
      MemberRecord sub = nr.Member;
      sub.Id = dto.I;
      sub.FirstName = dto.a;
      sub.MiddleName = dto.B;
      sub.LastName = dto.b;
      sub.BirthPlace = dto.C;
      sub.DocumentCode = dto.c;
      // IsActive is true only when the row's type id equals primaryTypeId; a row with
      // secondaryTypeId or any other id reads as inactive.
      sub.IsActive = dto.F == this.primaryTypeId;
      if (!dto.aC())
      {
        sub.BirthDate = dto.f;
      }
      sub.TaxNumber = dto.G;
      sub.RegistrationNumber = dto.g;
      // The email column may also hold registration-date text. Every match of the wC pattern is
      // removed to get a clean Email, and the first match is parsed separately into
      // RegistrationDate.
      sub.Email = Regex.Replace(dto.H, StringTable.wC(), string.Empty).Trim();
      sub.RegistrationDate = this.ExtractDate(dto.H);
      sub.Notes = dto.l;
      sub.Representative = dto.o;
      // Split on single spaces, keeping empty entries: "A B" gives Phone A and Fax B with no
      // Comment, while "A  B" gives Phone A, Fax "" and Comment B. Parts beyond the third are
      // ignored.
      if (!string.IsNullOrEmpty(dto.M))
      {
        string[] arr = dto.M.Split(new char[] { ' ' });
        if (arr.Length > 0)
        {
          sub.Phone = arr[0];
        }
        if (arr.Length > 1)
        {
          sub.Fax = arr[1];
        }
        if (arr.Length > 2)
        {
          sub.Comment = arr[2];
        }
      }
      // For each address line, the row value is used unless its check method is true, in which
      // case the ao() fallback is used. Number stays null when its check is true.
      AddressFields registeredAddress = new AddressFields();
      registeredAddress.Line1 = !dto.X() ? dto.D : StringTable.ao();
      registeredAddress.Line2 = !dto.Y() ? dto.d : StringTable.ao();
      registeredAddress.Line3 = !dto.Z() ? dto.E : StringTable.ao();
      registeredAddress.Line4 = !dto.aA() ? dto.e : StringTable.ao();
      registeredAddress.Note = !dto.aZ() ? dto.R : StringTable.ao();
      if (!dto.aX())
      {
        registeredAddress.Number = new int?(dto.Q);
      }
      sub.RegisteredAddress = registeredAddress;
      AddressFields postalAddress = new AddressFields();
      postalAddress.Line1 = !dto.aQ() ? dto.m : StringTable.ao();
      postalAddress.Line2 = !dto.aR() ? dto.N : StringTable.ao();
      postalAddress.Line3 = !dto.aS() ? dto.n : StringTable.ao();
      postalAddress.Line4 = !dto.aT() ? dto.O : StringTable.ao();
      postalAddress.Note = !dto.BA() ? dto.r : StringTable.ao();
      if (!dto.aY())
      {
        postalAddress.Number = new int?(dto.q);
      }
      sub.PostalAddress = postalAddress;
      return nr;
    }
    /// <summary>
    /// Regex.Match returns an empty Value when nothing matches, which leads to null. A match that
    /// does not fit the exact ci() format under the invariant culture also gives null rather than
    /// throwing.
    /// </summary>
    private DateTime? ExtractDate(string source)
    {
      string strDate = System.Text.RegularExpressions.Regex.Match(source, StringTable.wC()).Value;
      DateTime dt = DateTime.MinValue;
      IFormatProvider culture = CultureInfo.InvariantCulture;
      DateTimeStyles styles = DateTimeStyles.None;
      bool bCorrectDate = (!string.IsNullOrEmpty(strDate) && DateTime.TryParseExact(strDate, StringTable.ci(), culture, styles, out dt));
      return bCorrectDate ? (DateTime?)dt : null;
    }
    /// <summary>
    /// Does the same mapping as ToPerson for a record row, but with no meeting fields, and its
    /// email text is cleaned only when non-empty.
    /// </summary>
    private MemberRecord ToRecord(ControlRecordSet.ControlRecordRow dto)
    {
      MemberRecord nr = new MemberRecord();
      nr.Id = dto.A;
      nr.FirstName = dto.a;
      nr.MiddleName = dto.B;
      nr.LastName = dto.b;
      nr.BirthPlace = dto.C;
      nr.TaxNumber = dto.F;
      nr.RegistrationNumber = dto.f;
      nr.Email = dto.G;
      // The raw email is assigned first, so null or empty text is kept as it is and
      // RegistrationDate stays unset.
      if (!string.IsNullOrEmpty(dto.G))
      {
        nr.Email = Regex.Replace(dto.G, StringTable.wC(), string.Empty).Trim();
        nr.RegistrationDate = this.ExtractDate(dto.G);
      }
      nr.IsActive = dto.e == this.primaryTypeId;
      nr.Notes = dto.h;
      nr.Representative = dto.k;
      if (!string.IsNullOrEmpty(dto.I))
      {
        string[] arr = dto.I.Split(new char[] { ' ' });
        if (arr.Length > 0)
        {
          nr.Phone = arr[0];
        }
        if (arr.Length > 1)
        {
          nr.Fax = arr[1];
        }
        if (arr.Length > 2)
        {
          nr.Comment = arr[2];
        }
      }
      AddressFields registeredAddress = new AddressFields();
      registeredAddress.Line1 = !dto.R() ? dto.c : StringTable.ao();
      registeredAddress.Line2 = !dto.S() ? dto.D : StringTable.ao();
      registeredAddress.Line3 = !dto.T() ? dto.d : StringTable.ao();
      registeredAddress.Line4 = !dto.U() ? dto.E : StringTable.ao();
      if (!dto.aI())
      {
        registeredAddress.Number = new int?(dto.L);
      }
      nr.RegisteredAddress = registeredAddress;
      AddressFields postalAddress = new AddressFields();
      postalAddress.Line1 = !dto.aD() ? dto.i : StringTable.ao();
      postalAddress.Line2 = !dto.aE() ? dto.J : StringTable.ao();
      postalAddress.Line3 = !dto.aF() ? dto.j : StringTable.ao();
      postalAddress.Line4 = !dto.aG() ? dto.K : StringTable.ao();
      if (!dto.aJ())
      {
        postalAddress.Number = new int?(dto.l);
      }
      nr.PostalAddress = postalAddress;
      return nr;
    }
    /// <summary>
    /// Builds a single-row set for an insert or update. The row comes from ctx.A.t(), is filled
    /// from the MeetingRecord, and is passed to ctx.A.A before returning. Owner id, type id and
    /// source id come from this instance, not from the model.
    /// </summary>
    private ControlPersonRecord ToPersonRecord(MeetingRecord n)
    {
      ControlPersonRecord ctx = new ControlPersonRecord();
      ControlPersonRecord.ControlPersonRow dto = ctx.A.t();
      dto.A = n.Number;
      dto.i = n.Code;
      // Only the date part is stored: a CreatedAt at 14:30 is written as midnight of the same day,
      // so time of day does not survive a round trip.
      dto.J = n.CreatedAt.Date;
      if (n.ClosedAt.HasValue)
      {
        dto.j = n.ClosedAt.Value.Date;
      }
      dto.K = n.Title;
      dto.P = n.Remarks;
      dto.p = n.Description;
      if (n.Member.Id.HasValue)
      {
        dto.I = n.Member.Id.Value;
      }
      dto.a = n.Member.FirstName;
      dto.B = n.Member.MiddleName;
      dto.b = n.Member.LastName;
      if (n.Member.BirthDate.HasValue)
      {
        dto.f = n.Member.BirthDate.Value.Date;
      }
      dto.C = n.Member.BirthPlace;
      dto.c = n.Member.DocumentCode;
      AddressFields registeredAddress = n.Member.RegisteredAddress;
      dto.D = registeredAddress.Line1;
      dto.d = registeredAddress.Line2;
      dto.E = registeredAddress.Line3;
      dto.e = registeredAddress.Line4;
      // A missing number calls dto.ax() instead of assigning a value. The same pattern is used for
      // the postal number with dto.ay().
      if (registeredAddress.Number.HasValue)
      {
        dto.Q = registeredAddress.Number.Value;
      }
      else
      {
        dto.ax();
      }
      AddressFields postalAddress = n.Member.PostalAddress;
      dto.m = postalAddress.Line1;
      dto.N = postalAddress.Line2;
      dto.n = postalAddress.Line3;
      dto.O = postalAddress.Line4;
      if (postalAddress.Number.HasValue)
      {
        dto.q = postalAddress.Number.Value;
      }
      else
      {
        dto.ay();
      }
      dto.g = n.Member.RegistrationNumber;
      dto.G = n.Member.TaxNumber;
      dto.H = n.Member.Email;
      // The date is formatted with ci() and appended through the Rw() format unless the email
      // already contains that text. This keeps repeated saves from adding the date again.
      if (n.Member.RegistrationDate.HasValue)
      {
        DateTime value = n.Member.RegistrationDate.Value;
        string dtString = value.Date.ToString(StringTable.ci());
        if (n.Member.Email == null || !n.Member.Email.Contains(dtString))
        {
          dto.H += string.Format(StringTable.Rw(), dtString);
        }
      }
      dto.L = this.ownerId;
      // Writing the type id this way is the inverse of the IsActive read in ToPerson: true gives
      // primaryTypeId and false gives secondaryTypeId.
      dto.F = n.Member.IsActive ? primaryTypeId : secondaryTypeId;
      dto.k = this.sourceId;
      // Last name is checked first and first name only as a fallback; see IsValidDescription.
      dto.h = this.IsValidDescription(dto.b, dto.a);
      dto.M = TextUtils.FormatPersonName(n.Member.Fax, n.Member.Comment, n.Member.Phone);
      dto.o = n.Member.Representative;
      dto.l = n.Member.Notes;
      ctx.A.A(dto);
      return ctx;
    }
    /// <summary>
    /// Record-level version of ToPersonRecord. The same encodings go to different columns, and the
    /// row comes from ctx.A.o().
    /// </summary>
    private ControlRecordSet ToRecordSet(MemberRecord n)
    {
      ControlRecordSet ctx = new ControlRecordSet();
      ControlRecordSet.ControlRecordRow dto = ctx.A.o();
      if (n.Id.HasValue)
      {
        dto.A = n.Id.Value;
      }
      dto.a = n.FirstName;
      dto.B = n.MiddleName;
      dto.b = n.LastName;
      dto.C = n.BirthPlace;
      AddressFields registeredAddress = n.RegisteredAddress;
      dto.c = registeredAddress.Line1;
      dto.D = registeredAddress.Line2;
      dto.d = registeredAddress.Line3;
      dto.E = registeredAddress.Line4;
      if (registeredAddress.Number.HasValue)
      {
        dto.L = registeredAddress.Number.Value;
      }
      else
      {
        dto.ai();
      }
      AddressFields postalAddress = n.PostalAddress;
      dto.i = postalAddress.Line1;
      dto.J = postalAddress.Line2;
      dto.j = postalAddress.Line3;
      dto.K = postalAddress.Line4;
      if (postalAddress.Number.HasValue)
      {
        dto.l = postalAddress.Number.Value;
      }
      else
      {
        dto.aj();
      }
      dto.F = n.TaxNumber;
      dto.f = n.RegistrationNumber;
      dto.G = n.Email;
      if (n.RegistrationDate.HasValue)
      {
        DateTime value = n.RegistrationDate.Value;
        // Unlike ToPersonRecord, the full DateTime value is formatted here rather than its Date
        // part.
        string dtString = value.ToString(StringTable.ci());
        if (n.Email == null || !n.Email.Contains(dtString))
        {
          dto.G += string.Format(StringTable.Rw(), dtString);
        }
      }
      dto.g = this.sourceId;
      dto.H = this.IsValidDescription(dto.b, dto.a);
      dto.e = n.IsActive ? this.primaryTypeId : this.secondaryTypeId;
      dto.I = TextUtils.FormatPersonName(n.Fax, n.Comment, n.Phone);
      dto.k = n.Representative;
      dto.h = n.Notes;
      ctx.A.A(dto);
      return ctx;
    }
    /// <summary>
    /// Only the first non-empty input is examined: scc if present, otherwise gguid. If the matcher
    /// sets neither flag, the result is true. If it sets any flag, the result is isTimeCaseNumber:
    /// flags (true, false) or (true, true) give true, and (false, true) gives false. Two empty
    /// inputs give true.
    /// </summary>
    private bool IsValidDescription(string scc, string gguid = "")
    {
      bool isTimeCaseNumber = false;
      bool isTheCaseNumber = false;
      if (!string.IsNullOrEmpty(scc))
      {
        TextUtils.MatchesKnownPatterns(scc, ref isTimeCaseNumber, ref isTheCaseNumber);
        if (isTimeCaseNumber | isTheCaseNumber)
          return isTimeCaseNumber;
        return true;
      }
      if (!string.IsNullOrEmpty(gguid))
      {
        TextUtils.MatchesSecondaryPatterns(gguid, ref isTimeCaseNumber, ref isTheCaseNumber);
        if (isTimeCaseNumber | isTheCaseNumber)
          return isTimeCaseNumber;
        return true;
      }
      return true;
    }
    /// <summary>
    /// Persons must agree on IsActive. Active persons are compared on all three name parts.
    /// Inactive persons are compared only on FirstName, after every match of the cqJ pattern is
    /// removed.
    /// </summary>
    public bool ArePersonsEquivalent(MeetingRecord x, MeetingRecord y)
    {
      if (x.Member.IsActive != y.Member.IsActive)
      {
        return false;
      }
      if (x.Member.IsActive)
      {
        if (!this.EqualsIgnoreCase(x.Member.FirstName, y.Member.FirstName))
        {
          return false;
        }
        if (!this.EqualsIgnoreCase(x.Member.MiddleName, y.Member.MiddleName))
        {
          return false;
        }
        if (!this.EqualsIgnoreCase(x.Member.LastName, y.Member.LastName))
        {
          return false;
        }
      }
      else
      {
        // Regex.Replace throws ArgumentNullException on null input, so both FirstName values must
        // be non-null in this branch.
        string xM = System.Text.RegularExpressions.Regex.Replace(x.Member.FirstName, StringTable.cqJ(), string.Empty);
        string yM = System.Text.RegularExpressions.Regex.Replace(y.Member.FirstName, StringTable.cqJ(), string.Empty);
        if (!this.EqualsIgnoreCase(xM, yM))
        {
          return false;
        }
      }
      return true;
    }
    /// <summary>
    /// Сравнение строк
    /// </summary>
    /// <param name="x">Строка №1</param>
    /// <param name="y">Строка №2</param>
    /// <returns>true - строки одинаковы/false - отличны</returns>
    private bool EqualsIgnoreCase(string x, string y)
    {
      // Uses the current culture with case ignored. Two nulls compare equal, but null and "" do
      // not.
      return (String.Compare(x, y, true) == 0);
    }
    /// <summary>
    /// Loads by the given number together with this owner id, then maps each row through ToPerson
    /// as ToPersons does.
    /// </summary>
    public IList<MeetingRecord> GetPersonsForRecord(int Id)
    {
      ControlPersonRecord ctx = this.dataRepository.LoadByNumberAndId(Id, this.ownerId);
      List<MeetingRecord> nrs = new List<MeetingRecord>();
      foreach (ControlPersonRecord.ControlPersonRow dto in ctx.A)
      {
        MeetingRecord nr = this.ToPerson(dto);
        nrs.Add(nr);
      }
      return nrs;
    }

    /// <summary>
    /// Each input line can yield at most one entry. A line qualifies through the two-date pattern
    /// or, failing that, the single-date pattern, and the text after the last date becomes the
    /// control type. Lines that fail any step are skipped without an error.
    /// </summary>
    public List<ControlPersonChangeLogInfo> ParseChangeLog(string code)
    {
      if (string.IsNullOrEmpty(code))
        return new List<ControlPersonChangeLogInfo>();
      List<ControlPersonChangeLogInfo> ctrlPersons = new List<ControlPersonChangeLogInfo>();
      using (var rdData = new StringReader(code))
      {
        //Если доходим до конца файла - выходим из цикла
        var currLine = string.Empty;
        var checkDatesPattern = StringTable.wL();
        var patternTheCaseNumber = StringTable.wl();
        var datePattern = StringTable.wM();
        // StringReader.Peek returns -1 only at the end of the text, so every line, including the
        // last one without a newline, is read.
        while (rdData.Peek() != -1)
        {
          //Cчитываем строки
          currLine = rdData.ReadLine();
          //Формируем результирующий список
          var ctrlPerson = new ControlPersonChangeLogInfo();
          var stDate = StringTable.ao();
          var enDate = StringTable.ao();
          var controlType = StringTable.ao();

          var matchesForDates = Regex.Matches(currLine, checkDatesPattern);
          if (matchesForDates.Count > 0)
          {
            // A two-date match must contain exactly two datePattern hits, the start and then the
            // end; one or three hits drop the line.
            var matchesDates = Regex.Matches(matchesForDates[0].Value, datePattern);
            if (matchesDates.Count != 2)
            {
              continue;
            }
            stDate = matchesDates[0].Value;
            enDate = matchesDates[1].Value;
          }
          else
          {
            // Fallback for lines without a date range: exactly one date is required, and enDate
            // keeps its ao() default.
            matchesForDates = Regex.Matches(currLine, patternTheCaseNumber);
            if (matchesForDates.Count <= 0)
            {
              continue;
            }
            var matchesDates = Regex.Matches(matchesForDates[0].Value, datePattern);
            if (matchesDates.Count != 1)
            {
              continue;
            }
            stDate = matchesDates[0].Value;
          }
          // Получили тип контроля
          if (matchesForDates.Count > 0)
          {
            // The control type is whatever follows the last match of the wm pattern built around
            // datePattern. Both the raw name and its ablative-case form from
            // TextUtils.DeclinePhrase are kept.
            MatchCollection matchesControlType = Regex.Matches(currLine, string.Format(StringTable.wm(), datePattern));
            Match lastMatch = matchesControlType[matchesControlType.Count - 1];
            int position = lastMatch.Index + lastMatch.Length;
            controlType = currLine.Substring(position).Trim();
            ctrlPerson.ControlTypeName = controlType;
            controlType = TextUtils.DeclinePhrase(controlType, OBVEVO.Domain.Declension.Padezh.Ablative);
            ctrlPerson.ControlTypeNameTP = controlType;
          }

          DateTime dummy = DateTime.MinValue;
          // Parsing uses DateTime.TryParse with the current culture. An unparseable start date
          // drops the line, and so does a non-empty end date that fails to parse.
          if (DateTime.TryParse(stDate, out dummy))
          {
            ctrlPerson.StartControlDate = dummy;
            if (!string.IsNullOrEmpty(enDate))
            {
              if (!DateTime.TryParse(enDate, out dummy)) continue;
              ctrlPerson.FinishControlDate = dummy;
            }
            // Entries without a control type are not added, even when their dates parsed.
            if (!string.IsNullOrEmpty(controlType))
            {
              ctrlPersons.Add(ctrlPerson);
            }
          }
        }
      }
      // Entries with an end date come first, because true sorts after false and the order is
      // descending. Within each group, entries are ordered by ascending start date, so a closed
      // entry precedes an open one even if it started later.
      return ctrlPersons.OrderByDescending(w => w.FinishControlDate.HasValue).ThenBy(w => w.StartControlDate).ToList();
    }
  }
}
