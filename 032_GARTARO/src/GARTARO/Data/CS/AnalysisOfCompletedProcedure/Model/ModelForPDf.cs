/*
 * Holds the input for report file generation as one JSON object: the procedure data under the
 * "data" key and the PDF generation parameters under "parameters". Newtonsoft.Json reads and
 * writes both through the public properties.
 */
using OBVEVO.Data.DAO;

namespace GARTARO.Data.CS.AnalysisOfCompletedProcedure.Model
{
    /// <summary>
    /// Модель для генерации файлов отчета
    /// </summary>
    public class ModelForPDf
    {
        /// <summary>
        /// Backing fields are hidden from the debugger so that only the Data and Parameters
        /// properties show; the properties pass reads and writes straight through to them.
        /// </summary>
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private ProcedureWithDeposit DataProperty;

        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private GenerationParametersInPdf ParametersProperty;

        [Newtonsoft.Json.JsonProperty("data")]
        public ProcedureWithDeposit Data 
        {
            get => DataProperty; 
            set => DataProperty = value;
        }


        [Newtonsoft.Json.JsonProperty("parameters")]
        public GenerationParametersInPdf Parameters 
        {
            get => ParametersProperty; 
            set => ParametersProperty = value;
        }




    }
}
