
/*
 * Defines the task of sending the newspaper a request to publish that the procedure was
 * introduced. Its texts are fixed, and the description is empty.
 */
namespace GARTARO.Robot.task.Публикация_в_коммерсанте.О_введении_процедуры
{
    class Заказать : AЗадача_для_процедуры
    {
        public override string Формулировка
        {
            get
            {
                return "Отправить заявку в газету об опубликовании сведений о введении процедуры";
            }
        }

        public override string КраткаяФормулировка
        {
            get
            {
                return "в Ъ о процедуре";
            }
        }

        public override string ОписаниеЗадачи
        {
            get
            {
                return "";
            }
        }
    }
}
