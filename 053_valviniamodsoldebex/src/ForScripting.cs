/*
 * Routes ajax actions from the AMA scripts in the browser to the module's backend.
 * Execute_ajax_action_for builds the dispatcher: known_actions switches on the action name, turns
 * the URL arguments or POST body into the typed argument classes, and calls the matching IBackend
 * method. Unrecognised names fall through to the handler supplied by the base class. Backend then
 * unpacks those argument objects into plain values, forwards each call to the IМетоды instance it
 * was given, and logs exceptions reported to it through log4net.
 */
using valvinia.wbi;
using valvinia.wbi.ajax;
using valvinia.mod.soldebex.bind_gartaro;
using System;
using torlavan.models;

namespace valvinia.mod.soldebex
{
    public class ForScripting : valvinia.wbi.ForScripting
    {
        public static task.Execute Execute_ajax_action_for(IBackend back)
        {
            // Layers from the inside out: the action switch with throw_unexpected_action as its
            // fallback, then Регистрируя_Exception given the same backend, then execute_ajax. The
            // backend fits Регистрируя_Exception because IBackend extends the exception registrar
            // interface.
            return execute_ajax(Регистрируя_Exception(back, known_actions(back, throw_unexpected_action())));
        }

        public static actions known_actions(IBackend over, actions for_unknown)
        {
            // Most cases pass p.url_args straight to a method whose parameter is an Args_* class,
            // so the parameter type selects the implicit conversion operator that parses the
            // arguments.
            return delegate (wparams p) {
                switch (p.action)
                {
                    case "documents.save":
                        // The POST body is turned to a string and cast to Args_documents, which
                        // deserializes it as JSON. Saving returns nothing, so the handler answers
                        // with a fixed ok result.
                        over.Сохранить_документы_в_ФХ((Args_documents)p.post_data.ToString());
                        return new AccountPublicationResult{ ok = true };

                    case "ama.procedure.select2": return over.GetProcedures(p.url_args);
                    case "ama.etype.select2": return over.GetExpenseTypes(p.url_args);
                    case "ama.epurpose.select2": return over.GetExpensePurposes(p.url_args);
                    case "ama.publication.seed": return over.GetPublication(p.url_args);
                    case "ama.section.select2": return over.Sections(p.url_args);
                    case "ama.publication.signature": return over.GetSignature(p.url_args);


                    case "ama.publication.registered":
                        over.Зарегистрировать_подачу_о_начале_процедуры(p.url_args);
                        // Registration produces no data, so the client receives null.
                        return null;

                    case "ama.publication.accounted":
                        return over.AccountPublication(p.url_args);

                    case "ama.publication.expense":
                        // The string body converts implicitly to Args_PublicationExpense, which
                        // parses it as JSON.
                        return over.AddPublicationExpense(p.post_data.ToString());
                    default:
                        return for_unknown(p);
                }
            };
        }
    }

    /// <summary>
    /// Интерфейс внутреннего обработчика запросов модуля со стороны скриптов AMA внутри браузера.
    /// </summary>
    public interface IBackend : valvinia.wbi.ForScripting.IРегистратор_исключений
    {
        void Сохранить_документы_в_ФХ(Args_documents post_data);
        Procedure GetProcedures(Args_Procedures args);
        ExpenseType GetExpenseTypes(Args_Select2 args);
        ExpensePurpose GetExpensePurposes(Args_Select2 args);
        Advertisement Sections(Args_Sections args);
        Publication GetPublication(Args_Publication args);
        Signature GetSignature(Args_Manager_ИНН args);
        void Зарегистрировать_подачу_о_начале_процедуры(Args_Procedure args);
        AccountPublicationResult AccountPublication(Args_PublicationAccount args_PublicationAccount);
        AccountPublicationResult AddPublicationExpense(Args_PublicationExpense post_data);
    }

    /// <summary>
    /// Реализация <c>IBackend</c> на основе <c>IМетоды</c>.
    /// </summary>
    public class Backend : IBackend
    {
        /// <summary>
        /// Set only by the one-argument constructor; the parameterless constructor leaves it null.
        /// </summary>
        private IМетоды m_external_methods;

        public Backend() { }
        public Backend(IМетоды external_methods) { m_external_methods = external_methods; }

        public void Сохранить_документы_в_ФХ(Args_documents post_data)
        {
            m_external_methods.Сохранить_документы_в_ФХ(post_data.документы);
        }

        private static log4net.ILog log = log4net.LogManager.GetLogger(typeof(Backend));
        /// <summary>
        /// Receives exceptions reported through the IРегистратор_исключений side of IBackend and
        /// writes them at error level with the exception attached.
        /// </summary>
        public void Зарегистрировать(Exception ex)
        {
            log.Error("Uncatched exception", ex);
        }

        /// <summary>
        /// The manager INN is passed before the query text, which is the reverse of the order in
        /// which Args_Procedures declares its fields.
        /// </summary>
        public Procedure GetProcedures(Args_Procedures args) { return m_external_methods.GetProcedures(args.manager_inn, args.Запрос); }
        public ExpenseType GetExpenseTypes(Args_Select2 args) { return m_external_methods.GetExpenseTypes(args.query); }
        public ExpensePurpose GetExpensePurposes(Args_Select2 args) { return m_external_methods.GetExpensePurposes(args.query); }
        public Advertisement Sections(Args_Sections args) { return m_external_methods.Sections(args.procedure_id, args.announcement_type, args.query); }
        public Publication GetPublication(Args_Publication args) { return m_external_methods.GetPublication(args.procedure_id, args.section, args.ptype); }
        public Signature GetSignature(Args_Manager_ИНН ИНН) { return m_external_methods.GetSignature(ИНН.ИНН); }
        public AccountPublicationResult AccountPublication(Args_PublicationAccount args_PublicationAccount) { return m_external_methods.AccountPublication(args_PublicationAccount.procedure_id, args_PublicationAccount.date_time, args_PublicationAccount.publish_newspaper_num, args_PublicationAccount.publish_advertisment_num, args_PublicationAccount.message); }


        public AccountPublicationResult AddPublicationExpense(Args_PublicationExpense post_data)
        {
            // Both a missing wrapper and a body without a "расход" member end here, reported under
            // the parameter name "расход".
            if (post_data == null || post_data.расход == null) throw new ArgumentNullException("расход");
            return m_external_methods.AddPublicationExpense(post_data.расход);
        }


        public void Зарегистрировать_подачу_о_начале_процедуры(Args_Procedure args)
        {
            // Сконструировать объект процедуры.
            var p = new Процедура
            {
                ama_id = args.procedure_id
            };

            // The Процедура carries only ama_id. The flag is true to mark the start-of-procedure
            // filing as made and false to clear that mark, as the argument's name states.
            m_external_methods.Зарегистрировать_подачу_о_начале_процедуры(p, args.true_начали_false_снять_отметку_о_подаче);
        }
    }
}
