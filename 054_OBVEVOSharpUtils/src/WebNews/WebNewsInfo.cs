/*
 * Describes where and how to request news: a base URL, two path prefixes, a list of
 * WebNewsArgumentInfo arguments and an optional list of files. ToString gives the URL for the
 * latest news. In GET mode the arguments go into its query string; in POST mode the URL carries
 * none, and BuildPOSTNameValueCollection supplies them as form fields instead. UpdateArgumentValue
 * changes argument values between requests.
 */
using System;
using System.Collections;
using System.Collections.Specialized;
using System.IO;
using System.Text;

namespace OBVEVO.SharpUtils.WebNews
   {
   public class WebNewsInfo
      {
      private readonly string m_MainURL;
      private readonly string m_GetLastWebNewsPrefix;
      private readonly string m_GetAllWebNewsPrefix;
      /// <summary>
      /// Every element must be a WebNewsArgumentInfo, because the loops cast each one.
      /// </summary>
      private readonly IList m_Arguments;
      private bool m_IsPOST;
      /// <summary>
      /// Stays null until Files is assigned; the constructors never set it.
      /// </summary>
      private string[] m_FileNames;

      public WebNewsInfo(string mainURL, string getLastPrefix, string getAllPrefix, IList arguments)
         : this(mainURL, getLastPrefix, getAllPrefix, arguments, false)
         {
         }

      public WebNewsInfo(string mainURL, string getLastPrefix, string getAllPrefix, IList arguments, bool isPOST)
         {
         m_MainURL = mainURL;
         m_GetAllWebNewsPrefix = getAllPrefix;
         m_GetLastWebNewsPrefix = getLastPrefix;
         m_Arguments = arguments;

         IsPOST = isPOST;
         }

      public bool IsPOST
         {
         get
            {
            return m_IsPOST;
            }
         set
            {
            m_IsPOST = value;
            }
         }

      public string[] Files
         {
         get
            {
            return m_FileNames;
            }
         set
            {
            m_FileNames = value;
            }
         }

      public override string ToString()
         {
         return BuildWebNewsURL(false);
         }

      #region PrivateMethods

      private string BuildWebNewsURL(bool getAll)
         {
         var stringBuilder = new StringBuilder(m_MainURL);

         stringBuilder.AppendFormat("{0}?", getAll ? m_GetAllWebNewsPrefix : m_GetLastWebNewsPrefix);

         if (IsPOST && !getAll)
            {
            stringBuilder.Replace("?", "/", stringBuilder.Length - 1, 1);
            }
         else
            {
            AddArgumentsToBuilder(stringBuilder);
            }

         return stringBuilder.ToString().TrimEnd('&');
         }

      private void AddArgumentsToBuilder(StringBuilder stringBuilder)
         {
         foreach (WebNewsArgumentInfo argument in m_Arguments)
            {
            // Only the empty string is skipped; a null value is appended as "name=".
            if (argument.Value != string.Empty)
               {
               stringBuilder.AppendFormat("{0}={1}&", argument.Name, argument.Value);
               }
            }
         }

      #endregion

      public NameValueCollection BuildPOSTNameValueCollection()
         {
         NameValueCollection postParams = new NameValueCollection();

         if (Files != null && Files.Length != 0)
            {
            // Only the first file's name, without its folder, is sent, under the key fileName.
            postParams.Add("fileName", Path.GetFileName(Files[0]));
            }

         foreach (WebNewsArgumentInfo argument in m_Arguments)
            {
            if (argument.Value != string.Empty)
               {
               postParams.Add(argument.Name, argument.Value);
               }
            }

         return postParams;
         }

      public void UpdateArgumentValue(string argumentName, string value)
         {
         foreach (WebNewsArgumentInfo argument in m_Arguments)
            {
            // The match is ordinal and case-sensitive. Every argument with that name is updated,
            // and an unknown name changes nothing.
            if (argument.Name == argumentName)
               {
               argument.Value = value;
               }
            }
         }
      }
   }
