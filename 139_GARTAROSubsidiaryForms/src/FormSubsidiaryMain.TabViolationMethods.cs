using Newtonsoft.Json;
using System.Windows.Forms;

namespace GARTARO.Subsidiary.Forms
{
    /// <summary>
    /// Управление вкладкой "Выявленные нарушения"
    /// </summary>
    partial class FormSubsidiaryMain
    {
        /// <summary>
        /// Метод, вызываемый из браузера. Добавляет нарушение
        /// </summary>
        /// <param name="violationJson"></param>
        public void AddViolation(string violationJson)
        {
            // Violation actions are forwarded as raw JSON or id strings; CViolation does the
            // parsing.
            _controllerViolation.AddViolation(violationJson);
        }

        /// <summary>
        /// Метод, вызываемый из браузера. Редактирует нарушение
        /// </summary>
        /// <param name="violationJson"></param>
        public void EditViolation(string violationJson)
        {
            _controllerViolation.EditViolation(violationJson);
        }

        /// <summary>
        /// Метод, вызываемый из браузера. Удаляет нарушение. Если оно связано с каким-либо заявлением,
        /// то оно, вместе с данными, будет удалено только в случае подтверждения удаления
        /// Если подтверждения не произошло, то выявленное нарушение не будет удалено
        /// </summary>
        /// <param name="violationIdStr"></param>
        public void DeleteViolation(string violationIdStr)
        {
            // Any confirmation before deletion of a linked violation is handled inside CViolation.
            _controllerViolation.DeleteViolation(violationIdStr);
        }
    }
}
