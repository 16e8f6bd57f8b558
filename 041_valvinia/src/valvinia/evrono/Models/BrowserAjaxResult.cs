/*
 * A mutable struct describing one HTTP-style response. Assigning it copies it, so setting a
 * property on the copy leaves the original unchanged.
 */
namespace valvinia.evrono.Models
{
    public struct BrowserAjaxResult
    {
        #region Result Item
        public bool Success { get; set; }
        public int StatusCode { get; set; }
        public string StatusText { get; set; }
        public string ContentType { get; set; }
        public string Content { get; set; }
        public string ContentDisposition { get; set; }
        #endregion
    }
}
