/*
 * Holds one news message as parsed by WebNews: its title, body, importance and voting flags, and
 * the end-of-activity value, each readable and writable.
 */
namespace OBVEVO.SharpUtils.WebNews
   {
   public class WebNew
      {
      private string m_Title;
      private string m_Body;
      private bool m_IsImportant;
      private bool m_IsVoting;
      /// <summary>
      /// Kept as the raw text of the response element; it is not parsed as a date.
      /// </summary>
      private string m_ActiveTo;

      public string Title
         {
         get
            {
            return m_Title;
            }
         set
            {
            m_Title = value;
            }
         }

      public string Body
         {
         get
            {
            return m_Body;
            }
         set
            {
            m_Body = value;
            }
         }

      public bool IsImportant
         {
         get
            {
            return m_IsImportant;
            }
         set
            {
            m_IsImportant = value;
            }
         }
      public bool IsVoting
         {
         get
            {
            return m_IsVoting;
            }
         set
            {
            m_IsVoting = value;
            }
         }
      public string ActiveTo
         {
         get
            {
            return m_ActiveTo;
            }
         set
            {
            m_ActiveTo = value;
            }
         }

      /// <summary>
      /// The constructor goes through the property setters. WebNews passes true for either flag
      /// only when its element text is exactly "true", case included.
      /// </summary>
      public WebNew(string title, string body, bool isImportant, bool isVoting, string activeTo)
         {
         Title = title;
         Body = body;
         IsImportant = isImportant;
         IsVoting = isVoting;
         ActiveTo = activeTo;
         }
      }
   }
