using System;
using System.Linq;
using GARTARO.CreditorMeetings.Core;
using OBVEVO.Domain.CreditorMeetings.Member;
using Xunit;

public class MeetingMembersTests : IClassFixture<SchemaDatabase>
{
    readonly SchemaDatabase _db;
    readonly Guid _manproc = Guid.NewGuid();
    readonly DateTime _meeting = new DateTime(2024, 6, 1);
    readonly Guid _secured, _unsecured, _subordinate, _paidOff;

    public MeetingMembersTests(SchemaDatabase db)
    {
        _db = db;
        var nonVotingKind = Guid.NewGuid();
        _db.Insert("Commitment", ("commitment_id", nonVotingKind), ("commitment_name", "Неустойка"), ("non_voting", true));
        Guid Creditor(string name, string inn, short queue, short part, out Guid registry)
        {
            var contact = Guid.NewGuid();
            registry = Guid.NewGuid();
            _db.Insert("Contact", ("contact_id", contact), ("lastname", name), ("inn", inn), ("type_id", new Guid("00000003-0000-0000-0000-000000000000")));
            _db.Insert("CreditorRegistry", ("registry_id", registry), ("contact_id", contact), ("manproc_id", _manproc), ("queue", queue), ("part", part));
            return contact;
        }
        Guid Claim(Guid registry, decimal sum, DateTime dateIn, Guid? kind = null, bool noteVote = false)
        {
            var id = Guid.NewGuid();
            _db.Insert("CreditorClaim", ("claim_id", id), ("root_id", id), ("registry_id", registry), ("claim_sum", sum), ("date_in", dateIn),
                ("commitment_id", kind), ("claim_is_note_vote", noteVote), ("include", true), ("is_archive", false), ("building_sum", 0m));
            return id;
        }
        void Paid(Guid claim, decimal sum) =>
            _db.Insert("CreditorClaimHistory", ("hist_id", Guid.NewGuid()), ("claim_id", claim), ("sum_paid", sum), ("date_paid", new DateTime(2024, 3, 1)));

        var early = new DateTime(2024, 1, 15);
        // Secured creditor (part 1): 1000 less 300 paid votes; a penalty claim of a non-voting kind does not.
        _secured = Creditor("Банк Залог", "7701000010", 3, 1, out var r1);
        Paid(Claim(r1, 1000m, early), 300m);
        Claim(r1, 250m, early, nonVotingKind);
        // Unsecured creditor (part 2): 500 votes, a claim marked as not voting does not, one filed after the meeting is not counted.
        _unsecured = Creditor("ООО Поставщик", "7701000011", 3, 2, out var r2);
        Claim(r2, 500m, early);
        Claim(r2, 200m, early, noteVote: true);
        Claim(r2, 900m, _meeting.AddDays(5));
        // A subordinate (queue 41) creditor is listed without a vote.
        _subordinate = Creditor("ИП Штрафов", "500100732259", 41, 2, out var r3);
        Claim(r3, 70m, early);
        // A claim paid in full leaves its creditor out.
        _paidOff = Creditor("АО Погашено", "7701000012", 3, 2, out var r4);
        Paid(Claim(r4, 100m, early), 100m);
    }

    [Fact]
    public void Voting_members_get_the_unpaid_sums_of_their_voting_claims()
    {
        using (var conn = _db.Open())
        {
            var controller = (CreditorMeetingController)new MeetingFactory(conn, _manproc, _meeting).CreateMeetingController(MeetingType.Creditors);
            var members = controller.GetVoteMembers(Guid.NewGuid(), _meeting).Cast<CreditorMember>().ToList();

            Assert.DoesNotContain(members, m => m.Id == _paidOff);
            var secured = members.Single(m => m.Id == _secured);
            Assert.Equal(700m, secured.ClaimSum.Deposit);
            Assert.Equal(0m, secured.ClaimSum.NotDeposit);
            Assert.True(secured.CanVote);

            var unsecured = members.Single(m => m.Id == _unsecured);
            Assert.Equal(500m, unsecured.ClaimSum.NotDeposit);
            Assert.True(unsecured.ClaimSum.NotAllVote);

            var subordinate = members.Single(m => m.Id == _subordinate);
            Assert.False(subordinate.CanVote);
            Assert.Equal(0m, subordinate.ClaimSum.NotDeposit);
            Assert.True(subordinate.IsPerson);
        }
    }

    [Fact]
    public void Notified_members_list_secured_creditors_first_and_leave_non_voters_unchecked()
    {
        using (var conn = _db.Open())
        {
            var members = new CreditorMeetingController(conn, false, _manproc, _meeting).GetNotificationMembers(Guid.NewGuid(), _meeting);

            Assert.Equal(3, members.Count);
            Assert.Equal(_secured, members[0].Id);
            Assert.False(members.Single(m => m.Id == _subordinate).IsChecked);
            Assert.True(members.Single(m => m.Id == _unsecured).IsChecked);
        }
    }

    [Fact]
    public void A_second_date_for_the_same_meeting_counts_the_claims_filed_by_that_date()
    {
        using (var conn = _db.Open())
        {
            var controller = new CreditorMeetingController(conn, false, _manproc, _meeting);
            var meeting = Guid.NewGuid();
            controller.GetVoteMembers(meeting, _meeting);
            var later = controller.GetVoteMembers(meeting, _meeting.AddDays(10)).Cast<CreditorMember>();

            Assert.Equal(1400m, later.Single(m => m.Id == _unsecured).ClaimSum.NotDeposit);
        }
    }
}
