namespace GARTARO.Subsidiary.Forms
{
    partial class FormSubsidiaryMain
    {
        /// <summary>
        /// Метод, вызываемый из браузера. Добавляет заявление
        /// </summary>
        /// <param name="prosecutionJson"></param>
        public void AddProsecution(string prosecutionJson)
        {
            // Every prosecution action is forwarded unchanged to CProsecution, which owns parsing,
            // validation and any error reporting.
            _controllerProsecution.AddProsecution(prosecutionJson);
        }

        /// <summary>
        /// Метод, вызываемый из браузера. Редактирует заявление и связи с ним
        /// </summary>
        /// <param name="prosecutionJson"></param>
        public void EditProsecution(string prosecutionJson)
        {
            _controllerProsecution.EditProsecution(prosecutionJson);
        }

        /// <summary>
        /// Редактирование старого заявления
        /// </summary>
        /// <param name="prosecutionIdStr"></param>
        public void EditOldProsecution(string prosecutionIdStr)
        {
            // Old prosecutions are keyed by strings beginning with "o" in the grid, so they travel
            // as separate ids from current ones.
            _controllerProsecution.EditOldProsecution(prosecutionIdStr);
        }

        /// <summary>
        /// Метод, вызываемый из браузера. Удаляет заявление по id
        /// </summary>
        /// <param name="prosecutionIdStr"></param>
        public void DeleteProsecution(string prosecutionIdStr)
        {
            _controllerProsecution.DeleteProsecution(prosecutionIdStr);
        }

        /// <summary>
        /// Удаление старого заявления
        /// </summary>
        /// <param name="oldProsecutionIdStr"></param>
        public void DeleteOldProsecution(string oldProsecutionIdStr)
        {
            _controllerProsecution.DeleteOldProsecution(oldProsecutionIdStr);
        }

        /// <summary>
        /// Перемещение КДЛ из формы КДЛ в форму Заявлений
        /// </summary>
        public void MoveControlPersonsToProsecutions()
        {
            // Forwarded to CProsecution, which was built with this form and its browser control.
            _controllerProsecution.MoveControlPersonsToProsecutions();
        }

        /// <summary>
        /// Создание и открытие заявления о признании права требования обоснованным
        /// </summary>
        /// <returns></returns>
        public string OpenClaimStatementDocument(string prosecutionIdStr)
        {
            return _controllerProsecution.OpenClaimStatementDocument(prosecutionIdStr);
        }

        /// <summary>
        /// Метод, вызываемый из браузера. Проверяет уникальность набора КДЛ заявления
        /// </summary>
        /// <param name="prosecutionJson"></param>
        /// <returns></returns>
        public bool? IsUniqueProsecutionControlPersons(string prosecutionJson)
        {
            // Nullable result; the meaning of null is decided inside CProsecution.
            return _controllerProsecution.IsUniqueProsecutionControlPersons(prosecutionJson);
        }
    }
}
