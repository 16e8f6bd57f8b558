/*
 * Answers whether a file's access control list grants a fixed set of rights. Each method reads
 * explicit and inherited rules, with SIDs as identities, and counts a rule only when it carries
 * every bit of the method's mask. It returns true only if some matching rule allows and none
 * denies. Rules of all identities count alike.
 */
using System.IO;
using System.Security.AccessControl;
using System.Security.Principal;

namespace OBVEVO.SharpUtils.FileHelper
   {
   public class FilePermissions
      {
      /// <summary>
      /// A rule matches only when all bits of this mask are present in its rights; a rule holding
      /// just some of them is ignored.
      /// </summary>
      private const int WRITE = 278;

      private const int READ = 131209;

      public static bool HasWritePermission(string filePath)
         {
         bool write = false;
         bool deny = false;
         FileSecurity security = File.GetAccessControl(filePath);
         if (security == null)
            {
            return false;
            }

         // The two true arguments include explicit rules and rules inherited from parent folders.
         AuthorizationRuleCollection rules = security.GetAccessRules(true, true, typeof(SecurityIdentifier));

         if (rules == null)
            {
            return false;
            }

         foreach (FileSystemAccessRule rule in rules)
            {
            if ((WRITE & (int)rule.FileSystemRights) == WRITE)
               {
               if (rule.AccessControlType == AccessControlType.Allow)
                  {
                  write = true;
                  }
               else if (rule.AccessControlType == AccessControlType.Deny)
                  {
                  deny = true;
                  }
               }
            }

         // A single matching Deny rule outweighs any number of matching Allow rules. With no
         // matching rule at all, the result is false.
         return write && !deny;
         }

      public static bool HasReadPermission(string filePath)
         {
         bool read = false;
         bool deny = false;
         FileSecurity security = File.GetAccessControl(filePath);
         if (security == null)
            {
            return false;
            }

         AuthorizationRuleCollection rules = security.GetAccessRules(true, true, typeof (SecurityIdentifier));

         if (rules == null)
            {
            return false;
            }

         foreach (FileSystemAccessRule rule in rules)
            {
            if ((READ & (int)rule.FileSystemRights) == READ)
               {
               if (rule.AccessControlType == AccessControlType.Allow)
                  {
                  read = true;
                  }
               else if (rule.AccessControlType == AccessControlType.Deny)
                  {
                  deny = true;
                  }
               }
            }

         return read && !deny;
         }
      }
   }
