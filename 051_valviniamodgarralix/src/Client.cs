/*
 * Sends email jobs to a remote gateway over HTTP and checks their delivery status.
 * Заказать_отправку serializes the job to JSON without any letter or attachment content, then
 * appends each attachment's bytes as Base64 after a separator and posts the whole text.
 * Проверить_отправку asks for the status of a message by the id returned from sending. Both map
 * the nested REST reply classes into the IEmailer result types.
 */
using System;
using System.Text;
using System.Web.Script.Serialization;
using System.Net;
using valvinia;
using valvinia.mod.rsem;

namespace valvinia.mod.garralix
{
	public class Client : valvinia.Client, IEmailer
	{
		static private log4net.ILog log = log4net.LogManager.GetLogger(typeof(Client));
		/// <summary>
		/// Written before each attachment's Base64 text in the request body, so the JSON header and
		/// the attachment blocks can be told apart.
		/// </summary>
		private const string splitter = "---------------------------------------------------------------------";

		/// <summary>
		/// конструктор
		/// </summary>
		public Client(string base_url = null) : base(base_url ?? "https://mail-gateway.example/gartaro-api.php?")
		{
			write_to_error_log = (txt) => log.Error(txt);
			write_to_verbose_log = (txt) => log.Error(txt);
		}
		/// <summary>
		/// название сервиса 
		/// </summary>
		protected override string ServiceName()
		{
			return "garralix";
		}

		public На_заказ Заказать_отправку(На_отправку задание)
		{
			// The JSON header carries the job without letter content. Attachment bytes are sent
			// separately below it.
			var задание_без_содержимого = new Задание_без_содержимого((Задание_на_отправку_email_without_letter)задание);
			задание_без_содержимого.письмо = new Letter_without_content((Letter_without_attachment)задание.письмо);

			var attachments = задание.письмо.attachments;

			// Only filenames are kept, in array order, so the i-th filename in the JSON matches
			// the i-th Base64 block appended later.
			var all_attachments = new Attachment_without_content[attachments.Length];

			for (var i = 0; i < attachments.Length; i++)
				all_attachments[i] = new Attachment_without_content
				{ filename = ((Attachment_without_content)attachments[i]).filename };



			задание_без_содержимого.письмо.attachments = all_attachments;

			var data_to_send = new StringBuilder();

			var serializer = new JavaScriptSerializer();

			data_to_send.AppendLine(serializer.Serialize(задание_без_содержимого));

			// With no attachments the body is the JSON line alone. With two, it is the JSON,
			// separator, first Base64, separator, second Base64.
			for (var i = 0; i < attachments.Length; i++)
			{
				data_to_send.AppendLine(splitter);
				data_to_send.Append(Convert.ToBase64String(attachments[i].content));
			}

			var json_без_вложений = data_to_send.ToString();


			// The action and auth travel in the query string, while the body holds only the job
			// text.
			var uri = base_url + "action=email.send&auth=" + get_auth_arg_value();


			try
			{
				var http_responce = HttpPost_text_DeserializeOkResponse<Rest_на_заказ>(uri, json_без_вложений);

				// преобразовать http_responce в Response
				var r = new На_заказ
				{
					ok = http_responce.ok,
					message = http_responce.message,
					id_Email_Message = http_responce.id_Email_Message
				};

				return r;
			}
			catch (HttpResponseException ex)
			{
				switch (ex.status)
				{
					// A 413 reply becomes a failed result with a size message instead of an
					// exception. Every other status is rethrown to the caller.
					case HttpStatusCode.RequestEntityTooLarge:
						// обработать ошибку - вложения слишком большие
						return new На_заказ
						{
							ok = false,
							message = "Размер сообщения (включая вложения) слишком большой. Рекомендуемый максимальный размер вложений 20М."
						};

					default: throw;
				}
			}
		}


		public Об_отправке Проверить_отправку(string id_Email_Message)
		{
			// Unlike sending, no HTTP errors are caught here, so exceptions from the GET reach the
			// caller.
			var request_url = base_url + "action=email.check" + "&id=" + id_Email_Message + "&auth=" + get_auth_arg_value();

			var http_responce = HttpGet_DeserializeOkResponse<Rest_об_отправке>(request_url);

			// преобразовать http_responce в Response
			var r = new Об_отправке
			{
				ok = http_responce.ok,
				message = http_responce.message,
				отправлено = http_responce.отправлено
			};

			return r;
		}


		private string get_auth_arg_value()
		{
			return "sdf";
		}

		/// <summary>
		/// Reply to a send request: the base ok/message fields plus the id that Проверить_отправку
		/// takes later.
		/// </summary>
		public class Rest_на_заказ : valvinia.RestClient.BaseResponse
		{
			public string id_Email_Message;
		}

		public class Rest_об_отправке : valvinia.RestClient.BaseResponse
		{
			public Отправлено отправлено;
		}

	}
}
