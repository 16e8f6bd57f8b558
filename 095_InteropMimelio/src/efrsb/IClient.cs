/*
 * Client contract for fetching new messages and for listing Процедура, СРО and АУ records.
 * Messages come either for one debtor by ИНН, ОГРН and СНИЛС after a revision, or for a batch of
 * requests returned keyed by string.
 */
using System.Collections.Generic;

namespace Interop.Mimelio.efrsb
{
  public interface IClient
  {
    List<PlainMessage> GetNewMessages(string ИНН, string ОГРН, string СНИЛС, int revision_greater_than = 0, int limit = 0);
    Dictionary<string, List<ProcedurePlainMessage>> GetNewMessages2(List<Запрос_сообщений_по_должнику> запросы, int limit = 0);
    List<Процедура> Процедуры_для_АУ(string ИНН, string regnum, string doNotUseDatamart = null);
    List<СРО> Список_СРО_АУ();
    List<АУ> АУ_по_строке_поиска(string фамилия_или_имя_или_отчество_или_инн_или_рег_номер = null);
  }
}
