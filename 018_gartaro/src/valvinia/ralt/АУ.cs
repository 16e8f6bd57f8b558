/*
 * Data shapes for a registration exchange. АУ holds the person's identifiers and how they were
 * specified. The two reply classes extend RestClient.BaseResponse, so the generic ok-checking
 * helpers can parse them.
 */
using System;
using System.Web.Script.Serialization;


namespace gartaro.valvinia.ralt
{
    public class АУ
    {
        public String Фамилия;
        public String Имя;
        public String Отчество;
        public String ИНН;
        public String Регистрационный_номер_в_ЕФРСБ;
        
        public String Номер_мобильного_телефона_для_кода_подтверждения;

        /// <summary>
        /// The values are fixed at 1 to 3, so the numbers stay stable if members are reordered.
        /// </summary>
        public enum Вариант_указания
        {
            Из_ефсрб=1,
            Стандартный_тестовый = 2,
            Новый = 3,
        }

        public Вариант_указания Указан_как;
    }

    public class На_запрос_регистрации: RestClient.BaseResponse
    {
        public String id_Trial;
    }

    public class На_код_подтверждения : RestClient.BaseResponse
    {
        public String Номер_договора;
        public Boolean Готовы_выдавать_лицензии;
    }
}
