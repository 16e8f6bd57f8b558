/*
 * Creates mass-report forms that all use the controller supplied when the factory was built.
 */
using GARTARO.MassReport.Interfaces;


namespace GARTARO.MassReport.Forms
{
    public class FormMassReportFactory
    {
        readonly IMassReportController _controllerProvider;
        public FormMassReportFactory(IMassReportController controllerProvider) {
            _controllerProvider = controllerProvider;
        }
        public IMassReportExternal Create()
        {
            // The second form argument is always passed as null from here.
            return new FormMassReport(_controllerProvider,null);
        }
    }
}
