/*
 * Groups command identifier strings into nested sealed classes by subject, such as employers,
 * leaders, mail, project groups, users, managers, roles, debtors and actions. Each entry is a
 * read-only static property returning a fixed literal, so a caller reads a value such as
 * AppCommands.ProjectGroup.Update to get the command text. No state is kept and no call order
 * matters. These are properties rather than const fields, so each literal is read at run time
 * instead of being copied into calling code when it is compiled.
 */
using System;

namespace GARTARO.Common.CS
{
    public sealed partial class AppCommands
    {
        /// <summary>
        /// These values read CommonNewCommand, CommonDeleteCommand and CommonUpdateCommand and
        /// carry no employer word, unlike CommonLeader's, so searching the command text for the
        /// group name will not find them.
        /// </summary>
        public sealed class CommonEmployer
        {
            public static string Create
            {
                get { return "CommonNewCommand"; }
            }

            public static string Delete
            {
                get { return "CommonDeleteCommand"; }
            }

            public static string Update
            {
                get { return "CommonUpdateCommand"; }
            }
        }

        /// <summary>
        /// Each value joins the group name, the operation and the suffix Command; for example,
        /// Create gives CommonLeaderCreateCommand.
        /// </summary>
        public sealed class CommonLeader
        {
            public static string Create
            {
                get { return "CommonLeaderCreateCommand"; }
            }

            public static string Delete
            {
                get { return "CommonLeaderDeleteCommand"; }
            }

            public static string Update
            {
                get { return "CommonLeaderUpdateCommand"; }
            }
        }

        /// <summary>
        /// Holds one entry whose text matches its property name exactly.
        /// </summary>
        public sealed class AccountTransaction
        {
            public static string AccountTransactionCopy
            {
                get { return "AccountTransactionCopy"; }
            }
        }

        /// <summary>
        /// Both values equal their property names, so the outgoing and incoming entries differ only
        /// in their Out and In endings.
        /// </summary>
        public sealed class Mail
        {
            /// <summary>
            /// Записть исходящего письма
            /// </summary>
            public static string CreateNewMailOut
            {
                get { return "CreateNewMailOut"; }
            }

            /// <summary>
            /// Запись входящего письма
            /// </summary>
            public static string CreateNewMailIn
            {
                get { return "CreateNewMailIn"; }
            }
        }

        /// <summary>
        /// Values put the verb before ProjectGroup, except ShowAll, whose text ends in List.
        /// </summary>
        public sealed class ProjectGroup
        {
            /// <summary>
            /// Создать новую
            /// </summary>
            public static string CreateNew
            {
                get { return "CreateNewProjectGroup"; }
            }

            /// <summary>
            /// Показать весь список
            /// </summary>
            public static string ShowAll
            {
                get { return "ShowProjectGroupList"; }
            }

            /// <summary>
            /// Обновить
            /// </summary>
            public static string Update
            {
                get { return "UpdateProjectGroup"; }
            }

            /// <summary>
            /// Удалить
            /// </summary>
            public static string Delete
            {
                get { return "DeleteProjectGroup"; }
            }
        }

        /// <summary>
        /// Follows the same verb-then-User pattern, and ShowAll likewise maps to a text ending in
        /// List.
        /// </summary>
        public sealed class User
        {
            /// <summary>
            /// Создать нового
            /// </summary>
            public static string CreateNew
            {
                get { return "CreateNewUser"; }
            }

            /// <summary>
            /// Показать весь список
            /// </summary>
            public static string ShowAll
            {
                get { return "ShowUserList"; }
            }

            /// <summary>
            /// Удалить
            /// </summary>
            public static string Delete
            {
                get { return "DeleteUser"; }
            }
        }

        /// <summary>
        /// Create maps to CreateNewManager, which follows the User and ProjectGroup spelling rather
        /// than CommonLeader's operation-after-name form.
        /// </summary>
        public sealed class Manager
        {
            /// <summary>
            /// Создать нового
            /// </summary>
            public static string Create
            {
                get { return "CreateNewManager"; }
            }

            /// <summary>
            /// Показать весь список
            /// </summary>
            public static string ShowAll
            {
                get { return "ShowManagerList"; }
            }
        }

        /// <summary>
        /// ShowAll's text says Roles rather than UserRole, while ChangeUserRole repeats its
        /// property name.
        /// </summary>
        public sealed class UserRole
        {
            /// <summary>
            /// Показать весь список
            /// </summary>
            public static string ShowAll
            {
                get { return "ShowRolesList"; }
            }

            public static string ChangeUserRole
            {
                get { return "ChangeUserRole"; }
            }
        }

        public sealed class Debtor
        {
            /// <summary>
            /// Обновить
            /// </summary>
            public static string Update
            {
                get { return "UpdateDebtor"; }
            }

        }

        /// <summary>
        /// Only Create carries the word New in its text; Delete and Update put the verb directly
        /// before ManagerProcedure.
        /// </summary>
        public sealed class ManagerProcedure
        {
            /// <summary>
            /// Создать нового
            /// </summary>
            public static string Create
            {
                get { return "CreateNewManagerProcedure"; }
            }

            public static string Delete
            {
                get { return "DeleteManagerProcedure"; }
            }

            public static string Update
            {
                get { return "UpdateManagerProcedure"; }
            }
        }


        /// <summary>
        /// Both values start with Service, so they share a prefix with some export and import
        /// entries of AppMenuCommands rather than with other groups here.
        /// </summary>
        public sealed class Service
        {
            /// <summary>
            /// Шаблоны для форм
            /// </summary>
            public static string FormTemplate
            {
                get { return "ServiceFormTemplate"; }
            }

            /// <summary>
            /// Шаблоны для мероприятий
            /// </summary>
            public static string ActionTemplate
            {
                get { return "ServiceActionTemplate"; }
            }
        }

        /// <summary>
        /// NewTemplate maps to NewTemplateDoc, the only value in this class whose text adds a word
        /// absent from its property name.
        /// </summary>
        public sealed class Action
        {
            /// <summary>
            /// Новое мероприятие
            /// </summary>
            public static string NewAction
            {
                get { return "NewAction"; }
            }

            public static string NewTemplate
            {
                get { return "NewTemplateDoc"; }
            }
        }

    }
}
