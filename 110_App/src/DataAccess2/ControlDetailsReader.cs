/*
 * Reads details for one owner id, fixed when the object is built, through three repositories that
 * share the same connection. GetLookupValue and HasLog pass the id straight to their repository.
 * GetControlType loads a data set and maps only its first element into a ContactDetails; otherwise
 * it returns null.
 */
using App.Messages;
using System;
using System.Data;

namespace DataAccess2
{
  public class ControlDetailsReader
  {
    private readonly LookupRepository lookupRepository;
    private readonly ReportRepository reportRepository;
    private readonly PermissionChecker permissionChecker;
    private readonly System.Guid ownerId;

    public ControlDetailsReader(IDbConnection conn, System.Guid id)
    {
      this.lookupRepository = new LookupRepository(conn);
      this.reportRepository = new ReportRepository(conn);
      this.permissionChecker = new PermissionChecker(conn);

      this.ownerId = id;
    }
    public string GetLookupValue()
    {
      return this.lookupRepository.GetStringById(this.ownerId);
    }
    public ContactDetails GetControlType()
    {
      ControlTypeList ctx = this.reportRepository.LoadDataSet(this.ownerId);
      // Only ctx.A[0] is mapped when ctx.A.c is positive; any further elements are ignored, and
      // null is returned otherwise.
      if (ctx.A.c > 0)
      {
        return this.ToContactDetails(ctx.A[0]);
      }
      return null;
    }
    public bool HasLog()
    {
      return this.permissionChecker.IsAuthorized(this.ownerId);
    }

    private ContactDetails ToContactDetails(ControlTypeList.ControlTypeRow dto)
    {
      ContactDetails nr = new ContactDetails();
      nr.Phone = dto.a;
      nr.Email = dto.B;
      nr.Fax = dto.b;
      nr.Website = dto.C;
      return nr;
    }
  }
}
