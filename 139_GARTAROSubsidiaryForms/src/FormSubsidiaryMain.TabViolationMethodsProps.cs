using GARTARO.Subsidiary.Forms.Models;
using Newtonsoft.Json;
using OBVEVO.WebForms.Model;
using System.Windows.Forms;

namespace GARTARO.Subsidiary.Forms
{
    /// <summary>
    /// Методы, вызываемые из клиентского кода
    /// </summary>
    partial class FormSubsidiaryMain
    {
        /// <summary>
        /// Read-only lookups for the page script; each returns a JSON string built by the
        /// controller.
        /// </summary>
        public string GetViolationLastNumberByTypeId(string violationtypeIdStr) =>
            _controllerViolation.GetViolationLastNumberByTypeId(violationtypeIdStr); // json-object string

        public string GetAllViolationTypes() =>
            _controllerViolation.GetAllViolationTypes(); // json-object array string

        public string GetControlPersonsWithoutProsecutions() =>
            _controllerProsecution.GetControlPersonsWithoutProsecutions(); // json-object array string

        public string GetControlPersonNames() =>
            _controllerProsecution.GetControlPersonNames(); // json-object array string

        public string GetAllViolations() =>
            _controllerViolation.GetAllViolations(); // json-object array string
    }
}
