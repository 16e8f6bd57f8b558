/*
 * Implements the ajax backend by forwarding each typed request to an external method set supplied
 * at construction. Lookups and the document and publication calls pass their argument fields
 * straight through. Photo calls first test whether the same object also implements the
 * photo-method interface, and when it does not they return an empty result or null, or do nothing.
 * Preview photos are paged here and their bytes encoded as Base64 text.
 */
using System;
using System.Linq;
using System.Web.Script.Serialization;
using valvinia.mod.alravio.bind_ama;
using valvinia.wbi.ajax;

namespace valvinia.mod.alravio
{
    public class Backend : IBackend
    {
        static log4net.ILog log = log4net.LogManager.GetLogger(typeof(Backend));

        /// <summary>
        /// Every call goes through this field. After the parameterless constructor it stays null,
        /// and then the `as` casts in the photo methods also yield null and take their fallback
        /// path.
        /// </summary>
        IМетоды m_external_methods;

        public Backend()
        { }
        public Backend(IМетоды external_methods)
        {
            m_external_methods = external_methods;
        }

        /// <summary>
        /// Logs any exception handed to it at error level with a fixed message; this is the
        /// exception-registering member that IBackend inherits.
        /// </summary>
        public void Зарегистрировать(Exception ex)
        {
            log.Error(@"Uncatched exception", ex);
        }

        public valvinia.mod.alravio.manager.info manager_info(Args_ИНН args)
        {
            return m_external_methods.получить_информацию_об_АУ(args.ИНН);
        }

        public valvinia.mod.alravio.debtor.info debtor_info(Args_ИНН args)
        {
            return m_external_methods.получить_информацию_о_должнике(args.ИНН);
        }

        public valvinia.mod.alravio.debtor.Bank_account[] debtor_bank_accounts(Args_ИНН args)
        {
            return m_external_methods.получить_информацию_о_банковских_счетах_должника(args.ИНН);
        }

        public valvinia.mod.alravio.debtor.КМ.Учётная_единица[] debtor_bankrupt_objects(Args_get_bankrupt_objects args)
        {
            // ИНН and gartaro_ids are passed exactly as Args_get_bankrupt_objects filled them, and
            // either may be null when its argument was missing.
            return m_external_methods.получить_учётные_еденицы_КМ(args.ИНН, args.gartaro_ids);
        }

        public valvinia.mod.alravio.debtor.КМ.select2.Results find_debtor_bankrupt_objects(Args_find_bankrupt_objects args)
        {
            return m_external_methods.найти_учётные_еденицы_КМ(args.ИНН, args.поисковая_строка);
        }

        public valvinia.mod.alravio.procedure.info procedure_info(Args_ИНН_должника_ИНН_АУ args)
        {
            return m_external_methods.получить_информацию_о_процедуре(args.ИНН_должника, args.ИНН_АУ);
        }

        public void document_save(Args_document post_data)
        {
            // The procedure, file name and HTML body all come from the JSON post body, not from
            // query arguments.
            m_external_methods.на_генерацию_документа(post_data.процедура, post_data.filename, post_data.file_body_html);
        }

        public string public_message_efrsb(Args_send_efrsb_message args)
        {
            return m_external_methods.Разместить_черновик_объявления_о_торгах_на_ЕФРСБ(args.публикация);
        }

        public void open_etp_trade(Arg_URL args)
        {
            // Only an absolute http or https URL reaches Process.Start, which opens it with the
            // system's default handler. Anything else, including a relative or null URL, is
            // ignored without any error.
            if (Uri.TryCreate(args.url, UriKind.Absolute, out var uri)
                && (uri.Scheme == Uri.UriSchemeHttp || uri.Scheme == Uri.UriSchemeHttps))
            {
                System.Diagnostics.Process.Start(args.url);
            }
        }

        public LotPhotosPageDto lot_photos_for_preview(Args_lot_photos_for_preview args)
        {
            // The photo interface is optional on the external method set; without it the preview
            // is an empty page with total 0.
            var photoMethods = m_external_methods as IМетоды_работы_с_фотографиями;
            if (photoMethods == null)
            {
                return new LotPhotosPageDto { photos = new LotPhotoDto[0], total = 0 };
            }

            var photos = photoMethods.фотографии_для_превью(args.лот, args.max_width, args.max_height);
            // A limit of 0 or less falls back to 20 and a negative offset to 0. With 45 photos,
            // offset 40 and limit 0, Skip(40).Take(20) yields 5 entries while total stays 45, the
            // count before paging.
            int limit = args.limit > 0 ? args.limit : 20;
            int offset = args.offset > 0 ? args.offset : 0;

            // Each photo becomes a DTO whose content is Base64 text, or an empty string when its
            // bytes are null.
            var result = photos
                .Skip(offset)
                .Take(limit)
                .Select(photo => new LotPhotoDto
                {
                    fileName = photo.filename,
                    content = photo.content == null
                        ? ""
                        : Convert.ToBase64String(photo.content)
                })
                .ToArray();

            return new LotPhotosPageDto
            {
                photos = result,
                total = photos.Length
            };
        }

        public void lot_add_photos(Args_lot_add_photos args)
        {
            var photoMethods = m_external_methods as IМетоды_работы_с_фотографиями;
            if (photoMethods == null)
            {
                return;
            }

            photoMethods.добавить_фотографии(args.лот);
        }

        public void lot_attach_km_photos(Args_lot_add_photos args)
        {
            var photoMethods = m_external_methods as IМетоды_работы_с_фотографиями;
            if (photoMethods == null)
            {
                return;
            }

            photoMethods.прикрепить_фотографии_объектов_КМ(args.лот);
        }

        public void lot_open_photos_folder(Args_lot_open_photos_folder args)
        {
            var photoMethods = m_external_methods as IМетоды_работы_с_фотографиями;
            if (photoMethods == null)
            {
                return;
            }

            photoMethods.открыть_папку_фотографий(args.лот);
        }

        public void lot_open_photo(Args_lot_open_photo args)
        {
            var photoMethods = m_external_methods as IМетоды_работы_с_фотографиями;
            if (photoMethods == null)
            {
                return;
            }

            photoMethods.открыть_фотографию(args.лот, args.filename);
        }

        public void lot_delete_photos(Args_lot_delete_photos args)
        {
            var photoMethods = m_external_methods as IМетоды_работы_с_фотографиями;
            if (photoMethods == null)
            {
                return;
            }

            photoMethods.удалить_фотографии(args.лот, args.filenames);
        }

        public LotPhotoDto[] lot_prepare_photos_for_etp(Args_lot_add_photos args)
        {
            var photoMethods = m_external_methods as IМетоды_работы_с_фотографиями;
            if (photoMethods == null)
            {
                return new LotPhotoDto[0];
            }

            // Only file names are returned, each with empty content; the bytes of a single file
            // are fetched separately through lot_read_photo_for_etp.
            return photoMethods.подготовить_фотографии_для_этп(args.лот)
                .Select(photo => new LotPhotoDto
                {
                    fileName = photo.filename,
                    content = ""
                })
                .ToArray();
        }

        public LotPhotoDto lot_read_photo_for_etp(Args_lot_open_photo args)
        {
            var photoMethods = m_external_methods as IМетоды_работы_с_фотографиями;
            if (photoMethods == null)
            {
                return null;
            }

            var photos = photoMethods.получить_фотографию_для_этп(args.лот, args.filename);
            // Only the first entry of the array is used. Null is returned when there is no photo
            // interface, no result, an empty array, or a first entry without bytes.
            if (photos == null || photos.Length == 0 || photos[0].content == null)
            {
                return null;
            }

            var photo = photos[0];
            return new LotPhotoDto
            {
                fileName = photo.filename,
                content = Convert.ToBase64String(photo.content)
            };
        }
    }
}
