using OBVEVO.Domain.PacketRequest;
using OBVEVO.Domain;
using GARTARO.Domain;
using GARTARO.PacketRequest.Core.Interfaces;

namespace GARTARO.PacketRequest.Core.UnionPacketRequest
{
    /// <summary>
    /// Хелпер для <see cref="AboutWhoRequest"/>
    /// </summary>
    public static class AboutWhoRequestHelper
    {
        /// <summary>
        /// Метод для заполнения ссылающего экземпляра <see cref="AboutWhoRequest"/> из
        /// переданного экземпляра
        /// </summary>
        /// <param name="aboutWhoRequest">заполняющий экземпляр <see cref="AboutWhoRequest"/></param>
        /// <param name="fromAWR">берущий экземпляр <see cref="AboutWhoRequest"/></param>
        /// <returns>заполненный экземпляр <see cref="AboutWhoRequest"/></returns>
        internal static AboutWhoRequest FillFrom(this AboutWhoRequest aboutWhoRequest, AboutWhoRequest fromAWR)
        {
            // This is a merge that only ORs flags: a true value is never set back to false.
            // FirstSpouse is taken from the source only when the target has a spouse and no first
            // spouse yet.
            if (!aboutWhoRequest.HasDebtor)
                aboutWhoRequest.HasDebtor = fromAWR.HasDebtor;
            if (!aboutWhoRequest.HasSpouse)
                aboutWhoRequest.HasSpouse = fromAWR.HasSpouse;
            if (!aboutWhoRequest.HasCurrentSpouse)
                aboutWhoRequest.HasCurrentSpouse = fromAWR.HasCurrentSpouse;
            if (!aboutWhoRequest.HasExSpouse)
                aboutWhoRequest.HasExSpouse = fromAWR.HasExSpouse;
            if (!aboutWhoRequest.HasManySpouses)
                aboutWhoRequest.HasManySpouses = fromAWR.HasManySpouses;
            if (!aboutWhoRequest.HasMoreThenOneExSpouse)
                aboutWhoRequest.HasMoreThenOneExSpouse = fromAWR.HasMoreThenOneExSpouse;
            if (!aboutWhoRequest.HasChild)
                aboutWhoRequest.HasChild = fromAWR.HasChild;
            if (!aboutWhoRequest.MoreThenOneChild)
                aboutWhoRequest.MoreThenOneChild = fromAWR.MoreThenOneChild;
            if (aboutWhoRequest.HasSpouse && aboutWhoRequest.FirstSpouse is null)
                aboutWhoRequest.FirstSpouse = fromAWR.FirstSpouse;
            return aboutWhoRequest;
        }

        /// <summary>
        /// Метод, возвращающий общий экземпляр <see cref="AboutWhoRequest"/> для списка <see cref="RequestInfo"/>
        /// </summary>
        /// <param name="requestsInfoArray">Массив заявок</param>
        /// <returns>общий экземпляр <see cref="AboutWhoRequest"/></returns>
        internal static AboutWhoRequest GetAboutWhoAllRequests(RequestInfo[] requestsInfoArray)
        {
            AboutWhoRequest aboutWhoRequest = new AboutWhoRequest();

            // The result is the OR of every request's flags. HasExSpouse is not in the stop
            // condition, because HasMoreThenOneExSpouse already implies it.
            foreach (RequestInfo requestInfo in requestsInfoArray)
            {
                AboutWhoRequest tmpAWR = GetAboutWhoRequest(requestInfo);
                aboutWhoRequest.FillFrom(tmpAWR);
                // чтобы постоянно не обходить лист персон в заявках проверяем все типы персон и списка и 
                // если нужные нам типы есть, то прерываем работу метода
                if (aboutWhoRequest.HasDebtor && aboutWhoRequest.HasSpouse && aboutWhoRequest.HasManySpouses
                                              && aboutWhoRequest.HasMoreThenOneExSpouse && aboutWhoRequest.HasChild
                                              && aboutWhoRequest.MoreThenOneChild && aboutWhoRequest.HasCurrentSpouse)
                {
                    break;
                }
            }

            return aboutWhoRequest;
        }

        /// <summary>
        /// Получение экземпляра <see cref="AboutWhoRequest"/> по <see cref="RequestInfo"/>
        /// </summary>
        /// <param name="request">Экземпляр <see cref="RequestInfo"/></param>
        /// <param name="aboutWhoRequest">Экземпляр <see cref="AboutWhoRequest"/>, который учавствует как накопитель<remarks>Default == null</remarks></param>
        /// <returns>Экземпляр <see cref="AboutWhoRequest"/></returns>
        internal static AboutWhoRequest GetAboutWhoRequest(this RequestInfo request,
            AboutWhoRequest aboutWhoRequest = null)
        {
            if (aboutWhoRequest == null)
                aboutWhoRequest = new AboutWhoRequest();

            // The accumulator is filled in place, so a caller-supplied instance gathers flags
            // across calls.
            GetAboutWhoRequest(request.PersonList, aboutWhoRequest);
            return aboutWhoRequest;
        }

        /// <summary>
        /// Получение экземпляра <see cref="AboutWhoRequest"/> по <see cref="PersonInfo"/>[]
        /// </summary>
        /// <param name="persons"><see cref="PersonInfo"/>[]</param>
        /// <param name="aboutWhoRequest">Экземпляр <see cref="AboutWhoRequest"/>, который учавствует как накопитель<remarks>Default == null</remarks></param>
        /// <returns>Экземпляр <see cref="AboutWhoRequest"/></returns>
        public static AboutWhoRequest GetAboutWhoRequest(PersonInfo[] persons,
            AboutWhoRequest aboutWhoRequest = null)
        {
            if (aboutWhoRequest == null)
                aboutWhoRequest = new AboutWhoRequest();

            // Flags only ever turn on. A person who is none of the three types changes nothing,
            // and an empty array returns all flags false.
            foreach (PersonInfo person in persons)
            {
                if (person is DebtorInfo)
                    aboutWhoRequest.HasDebtor = true;
                if (person is SpouseInfo)
                {
                    aboutWhoRequest.HasSpouse = true;
                    SpouseInfo spouse = person as SpouseInfo;
                    if (!aboutWhoRequest.HasCurrentSpouse)
                        aboutWhoRequest.HasCurrentSpouse = spouse.IsCurrent;
                    // The first non-current spouse sets HasExSpouse. A later one is reached
                    // through else and sets HasMoreThenOneExSpouse. If a current spouse comes
                    // first, HasExSpouse is set to false and is tested again on the next spouse.
                    if (!aboutWhoRequest.HasExSpouse)
                        aboutWhoRequest.HasExSpouse = !spouse.IsCurrent;
                    else if (!aboutWhoRequest.HasMoreThenOneExSpouse)
                        aboutWhoRequest.HasMoreThenOneExSpouse = !spouse.IsCurrent;
                    if (aboutWhoRequest.FirstSpouse is null)
                        aboutWhoRequest.FirstSpouse = spouse;
                    // Many spouses means one current plus one ex spouse, or two ex spouses. This
                    // is recomputed on every spouse so it always matches the flags above.
                    aboutWhoRequest.HasManySpouses = aboutWhoRequest.HasCurrentSpouse && aboutWhoRequest.HasExSpouse
                                                                                       ||
                                                                                       aboutWhoRequest
                                                                                           .HasMoreThenOneExSpouse;
                }
                if (person is ChildInfo)
                {
                    // The order matters: the second child sets MoreThenOneChild before HasChild is
                    // checked. Swapping the two checks would mark the first child as more than
                    // one.
                    if (aboutWhoRequest.HasChild && !aboutWhoRequest.MoreThenOneChild)
                        aboutWhoRequest.MoreThenOneChild = true;
                    if (!aboutWhoRequest.HasChild)
                        aboutWhoRequest.HasChild = true;
                }

                // чтобы постоянно не обходить лист персон в заявках проверяем все типы персон и списка и 
                // если нужные нам типы есть, то прерываем работу метода
                if (aboutWhoRequest.HasDebtor && aboutWhoRequest.HasSpouse && aboutWhoRequest.HasManySpouses
                    && aboutWhoRequest.HasMoreThenOneExSpouse && aboutWhoRequest.HasChild
                    && aboutWhoRequest.MoreThenOneChild && aboutWhoRequest.HasCurrentSpouse)
                {
                    break;
                }
            }

            return aboutWhoRequest;
        }
    }
}
