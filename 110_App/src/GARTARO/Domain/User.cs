/*
 * Describes an application user: identity, linked ManagerId, login and password, contact details,
 * a task-notification flag, access level and the roles held per project group.
 */
using System;
using System.Collections.Generic;

namespace GARTARO.Domain
{
    public class User
    {
        public Guid Id { get; set; }

        public Guid ManagerId { get; set; }
        
        public string Login { get; set; }
        
        public string Password { get; set; }

        public string FullName { get; set; }

        public string Position { get; set; }

        public string Email { get; set; }
        
        public bool NotifyAboutTask { get; set; }

        public int AccessLevel { get; set; }

        /// <summary>
        /// No default list is created, so this stays null until assigned.
        /// </summary>
        public IList<ProjectGroupUserRole> UserRoles { get; set; }
    }
}
