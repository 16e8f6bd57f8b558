/*
 * Declares four client operations that exchange the types in rpss_common; all but
 * Проверить_отправку also take Данные_авторизации, and ids are passed as strings.
 */
namespace valvinia.mod.rpss {
    public interface IRpssClient {
        На_заказ Заказать_отправку(На_отправку задание, Данные_авторизации авторизация);
        Об_отправке Проверить_отправку(string id_Letter_Message);
        Код_доступа_письма Получить_код_доступа(string id_Letter_Message, Данные_авторизации авторизация);
        Закрывающие_документы Получить_закрывающие_документы(string inn, System.DateTime from, System.DateTime to, Данные_авторизации авторизация);
    }
}
