/*
 * Abstraction over the trial registration client: start a registration, resend or report the
 * confirmation code, save an e-mail, and finish.
 */
namespace gartaro.valvinia.ralt
{
	public interface IClient
	{
		На_запрос_регистрации Запросить_регистрацию_пробной_версии_LORDATEC_для(string version, АУ ау, string utm = null);
		RestClient.BaseResponse Выслать_код_подтверждения_повторно(string id_Trial, АУ ау);
		RestClient.BaseResponse Сообщить_полученный_код_подтверждения(string id_Trial, string код_подтверждения);
		RestClient.BaseResponse Сохранить_указанную_электронную_почту(string id_Trial, string email);
		На_код_подтверждения Завершить_регистрацию(string id_Trial);
	}
}
