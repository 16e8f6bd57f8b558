/*
 * Links a person to the case id that LookupRepository resolves from the owner id given at
 * construction. SaveLink does nothing when that case id is Guid.Empty or no person id is given.
 * Otherwise it queries the membership repository for that case and person pair.
 */
using System;
using System.Data;

namespace DataAccess2
{
  public class PersonLinkWriter
  {
    private readonly System.Guid ownerId;
    private readonly MembershipRepository membershipRepository;
    private readonly LookupRepository lookupRepository;

    public PersonLinkWriter(IDbConnection conn, System.Guid id)
    {
      this.ownerId = id;
      this.membershipRepository = new MembershipRepository(conn);
      this.lookupRepository = new LookupRepository(conn);
    }
    public void SaveLink(Guid? personId)
    {
      Guid caseId = this.lookupRepository.GetGuidById(this.ownerId);
      if (caseId == Guid.Empty)
        return;
      if (!personId.HasValue)
        return;
      Guid guidPerson = personId.Value;
      if (this.membershipRepository.CountMemberships(caseId, guidPerson) == 0)
      {
        this.membershipRepository.RemoveMembership(caseId, guidPerson);
      }
    }
  }
}
