/*
 * Plain holder for one user record: ids, login, password, full name, position, email, a
 * task-notification flag, an integer AccessLevel and a SchedullerOptions string.
 */
using System;

namespace GARTARO.MoveProcedure.RItoUD.Models
{
    class UserRow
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

        public string SchedullerOptions { get; set; }
    }
}
