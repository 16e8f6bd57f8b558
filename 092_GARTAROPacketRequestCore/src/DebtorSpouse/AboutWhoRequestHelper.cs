/*
 * Works out which kinds of people a packet request covers: a debtor, a current spouse, one or more
 * former spouses, and the first spouse met. The flags build up in one AboutWhoRequest as person
 * lists are scanned. Once a flag is true nothing sets it back to false, so passing the same object
 * through several calls merges their results. The array overload scans one person list, the
 * RequestInfo overload reads its PersonList, and the multi-request method feeds every request into
 * one shared result, stopping early once every flag it watches is set.
 */
using OBVEVO.Domain.PacketRequest;

namespace GARTARO.PacketRequest.Core.DebtorSpouse
{
    static public class AboutWhoRequestHelper
    {
        internal static AboutWhoRequest GetAboutWhoAllRequests(RequestInfo[] requestsInfoArray)
        {
            var result = new AboutWhoRequest();
            foreach (var requestInfo in requestsInfoArray)
            {
                GetAboutWhoRequest(requestInfo, result);
                // HasExSpouse is not tested here because HasMoreThenOneExSpouse can only become
                // true after it. Stopping therefore means a debtor, a current spouse and at least
                // two former spouses were found.
                if (result.HasDebtor && result.HasSpouse && result.HasCurrentSpouse && result.HasManySpouses && result.HasMoreThenOneExSpouse)
                    break;
            }
            return result;
        }
        internal static AboutWhoRequest GetAboutWhoRequest(RequestInfo request, AboutWhoRequest aboutWhoRequest = null)
        {
            if (aboutWhoRequest == null)
                aboutWhoRequest = new AboutWhoRequest();

            GetAboutWhoRequest(request.PersonList, aboutWhoRequest);
            return aboutWhoRequest;

        }

        static public AboutWhoRequest GetAboutWhoRequest(PersonInfo[] persons, AboutWhoRequest aboutWhoRequest = null)
        {

            if (aboutWhoRequest == null)
                aboutWhoRequest = new AboutWhoRequest();

            foreach (var person in persons)
            {
                if (person is DebtorInfo)
                    aboutWhoRequest.HasDebtor = true;
                if (person is SpouseInfo)
                {
                    aboutWhoRequest.HasSpouse = true;
                    SpouseInfo spouseInfo = person as SpouseInfo;
                    if (!aboutWhoRequest.HasCurrentSpouse)
                        aboutWhoRequest.HasCurrentSpouse = spouseInfo.IsCurrent;
                    // The first former spouse sets HasExSpouse, and only a later one can set
                    // HasMoreThenOneExSpouse. For the list current, ex, ex, the second ex raises
                    // the second flag.
                    if (!aboutWhoRequest.HasExSpouse)
                        aboutWhoRequest.HasExSpouse = !spouseInfo.IsCurrent;
                    else if (!aboutWhoRequest.HasMoreThenOneExSpouse)
                        aboutWhoRequest.HasMoreThenOneExSpouse = !spouseInfo.IsCurrent;
                    // FirstSpouse is the first SpouseInfo in list order, whether current or
                    // former; callers take grammatical gender from it.
                    if (aboutWhoRequest.FirstSpouse == null)
                        aboutWhoRequest.FirstSpouse = spouseInfo;

                    aboutWhoRequest.HasManySpouses = (aboutWhoRequest.HasCurrentSpouse && aboutWhoRequest.HasExSpouse) || aboutWhoRequest.HasMoreThenOneExSpouse;
                }

                // Same early exit as the multi-request loop; it includes HasCurrentSpouse,
                // so a list does not stop before a later current spouse is seen.
                if (aboutWhoRequest.HasDebtor && aboutWhoRequest.HasSpouse && aboutWhoRequest.HasCurrentSpouse && aboutWhoRequest.HasManySpouses && aboutWhoRequest.HasMoreThenOneExSpouse)
                    break;
            }
            return aboutWhoRequest;
        }
    }
}
