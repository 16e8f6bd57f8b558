/*
 * Holds one page of items of type T and the next-page token.
 */
namespace OBVEVO.Analytics.GoogleCalendarAPI.Models
{
    public class ItemsContainer<T>
    {
        public T[] items { get; set; }
        public string nextPageToken { get; set; }
    }
}
