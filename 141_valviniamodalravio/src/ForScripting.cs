/*
 * Maps ajax action names to IBackend calls and builds the executor that the module stores.
 * Execute_ajax_action_for nests three layers: the action switch, whose default branch defers to
 * the unexpected-action handler, then the exception-registering layer that is given the backend,
 * and execute_ajax on the outside. Inside the switch, the query dictionary becomes each method's
 * typed argument through implicit conversions, and commands without a result produce null.
 */
using System;
using valvinia.wbi.ajax;
using static valvinia.wbi.ajax.task;
using valvinia.mod.alravio.manager;
using GartaroJson = System.Web.Script.Serialization.ScriptIgnoreAttribute;
using valvinia.wbi;
using gartaro_action = System.Func<string>;
using valvinia.mod.alravio.procedure;
using valvinia.mod.alravio.debtor;
using valvinia.mod.alravio.debtor.КМ;
using valvinia.mod.alravio.debtor.КМ.select2;
using emod = valvinia.mod.alravio.efrsb;
using valvinia.mod.alravio.lot;
using Qualavik = valvinia.mod.alravio;

namespace valvinia.mod.alravio
{
    /// <summary>
    /// Lists every request the switch in known_actions can dispatch. Because it extends the
    /// exception registrar, one backend object serves both as the request handler and as the
    /// registrar passed to Регистрируя_Exception.
    /// </summary>
    public interface IBackend : valvinia.wbi.ForScripting.IРегистратор_исключений
    {
        manager.info manager_info(Args_ИНН args);
        debtor.info debtor_info(Args_ИНН args);
        Bank_account[] debtor_bank_accounts(Args_ИНН args);
        debtor.КМ.Учётная_единица[] debtor_bankrupt_objects(Args_get_bankrupt_objects args);
        Results find_debtor_bankrupt_objects(Args_find_bankrupt_objects args);
        procedure.info procedure_info(Args_ИНН_должника_ИНН_АУ args);
        void document_save(Args_document post_data);
        string public_message_efrsb(Args_send_efrsb_message args);
        void open_etp_trade(Arg_URL args);
        LotPhotosPageDto lot_photos_for_preview(Args_lot_photos_for_preview args);
        void lot_add_photos(Args_lot_add_photos args);
        void lot_attach_km_photos(Args_lot_add_photos args);
        void lot_open_photos_folder(Args_lot_open_photos_folder args);
        void lot_open_photo(Args_lot_open_photo args);
        void lot_delete_photos(Args_lot_delete_photos args);
        LotPhotoDto[] lot_prepare_photos_for_etp(Args_lot_add_photos args);
        LotPhotoDto lot_read_photo_for_etp(Args_lot_open_photo args);
    }

    public class ForScripting : valvinia.wbi.ForScripting
    {
        public static Execute Execute_ajax_action_for(IBackend back)
        {
            // known_actions is innermost, so both the backend calls and the unknown-action
            // fallback run inside the Регистрируя_Exception layer, which itself runs inside
            // execute_ajax.
            return execute_ajax(
                Регистрируя_Exception
                (back,
                  known_actions(back,
                      for_unknown: throw_unexpected_action())));
        }

        /// <summary>
        /// Returns a single delegate that switches on p.action. for_unknown receives the same
        /// parameters for any name not listed, and its return value becomes the result.
        /// </summary>
        public static valvinia.wbi.ForScripting.actions known_actions(IBackend over, valvinia.wbi.ForScripting.actions for_unknown)
        {
            var known_actions = new valvinia.wbi.ForScripting.actions
            (
            p =>
            {
                object result;
                switch (p.action)
                {
                    case "manager.info":
                        // p.url_args is a string dictionary here, and the compiler applies the
                        // parameter type's implicit conversion; for example, Args_ИНН reads its
                        // "inn" key.
                        result = over.manager_info(p.url_args);
                        break;
                    case "debtor.info":
                        result = over.debtor_info(p.url_args);
                        break;
                    case "debtor.bank-accounts":
                        result = over.debtor_bank_accounts(p.url_args);
                        break;
                    case "debtor.get-bankrupt-objects":
                        // Args_get_bankrupt_objects has no implicit conversion, so its
                        // string-dictionary factory is called explicitly; that factory parses
                        // gartaro_ids from JSON array text.
                        result = over.debtor_bankrupt_objects(Args_get_bankrupt_objects.FromStringDict(p.url_args));
                        break;
                    case "debtor.find-bankrupt-objects":
                        result = over.find_debtor_bankrupt_objects(p.url_args);
                        break;
                    case "procedure.info":
                        result = over.procedure_info(p.url_args);
                        break;
                    case "document.save":
                        // This is the one action that reads the post body instead of query
                        // arguments; its text converts implicitly to Args_document by JSON
                        // deserialization.
                        over.document_save(p.post_data.ToString());
                        result = null; // никакого результата не надо
                        break;
                    case "efrsb.public-message":
                        result = over.public_message_efrsb(p.url_args);
                        break;
                    case "trade-etp.open":
                        // The result is null whether or not the URL was actually opened, so the
                        // caller cannot tell an ignored URL from a launched one.
                        over.open_etp_trade(p.url_args);
                        result = null; // никакого результата не надо
                        break;
                    case "lot.photos-for-preview":
                        result = over.lot_photos_for_preview(p.url_args);
                        break;
                    case "lot.add-photos":
                        over.lot_add_photos(p.url_args);
                        result = null; // никакого результата не надо
                        break;
                    case "lot.attach-km-photos":
                        over.lot_attach_km_photos(p.url_args);
                        result = null; // никакого результата не надо
                        break;
                    case "lot.open-photo":
                        over.lot_open_photo(p.url_args);
                        result = null; // никакого результата не надо
                        break;
                    case "lot.open-photos-folder":
                        over.lot_open_photos_folder(p.url_args);
                        result = null; // никакого результата не надо
                        break;
                    case "lot.delete-photos":
                        over.lot_delete_photos(p.url_args);
                        result = null; // никакого результата не надо
                        break;
                    case "lot.prepare-photos-for-etp":
                        result = over.lot_prepare_photos_for_etp(p.url_args);
                        break;
                    case "lot.read-photo-for-etp":
                        result = over.lot_read_photo_for_etp(p.url_args);
                        break;
                    default:
                        // Any other name goes to for_unknown, including a misspelled one or one
                        // that differs only in case, because a string switch matches exactly and
                        // case-sensitively.
                        result = for_unknown(p);
                        break;
                }
                return result;
            }
            );
            return known_actions;
        }
    }
}
