using System.Windows.Forms;

namespace OBVEVO.Domain.Interfaces
{
    /// <summary>
    /// Entry points for messages to the public bankruptcy register. The Do methods take no
    /// arguments, so each must get its data from state it already holds.
    /// </summary>
    public interface IEfrsbPostMessage
	{
		/// <summary>
		/// IWin32Window is the Windows Forms handle type used as the parent of dialogs.
		/// </summary>
		void SetOwner(IWin32Window owner);
		void DoSendStatisticToDatamart(int statisticNumber);
		void OpenInstruction(int instructionNumber);
		void DoServiceFedresursArbitralDecree();
		/// <summary>Отправляет сообщение о проведении собрания комитета кредиторов.</summary>
		void DoCommAssemblyMessage();
		void DoWorkerAssemblyMessage();
		void DoBuilderAssemblyMessage();
		/// <summary>Отправляет сообщение о проведении собрания кредиторов.</summary>
		void DoAssemblyMessage();		
		void DoCommAssemblyResultMessage();
		void DoWorkerAssemblyResultMessage();
		void DoBuilderAssemblyResultMessage();
		/// <summary>
		/// This name is spelled as declared, and implementers and callers must match it exactly.
		/// </summary>
		void DoAssemlbyResultMessage();

        void DoPostDemandMessage();
        void DoPostInclusionClaimMessage();

        /// <summary>Отправляет в ЕФРСБ сообщение о прекращении проведения процедур банкротства</summary>
        void DoServiceElrolorCompletionOfProcedures();
        
        /// <summary>Отправляет в ЕФРСБ сообщение о прекращении производства по делу о банкротстве</summary>
        void DoServiceElrolorOnTerminationOfProceedings();
        /// <summary>
        /// The message number is passed as a string, not a numeric type.
        /// </summary>
        OBVEVO.Domain.Efrsb.EfrsbMessageRowClientInfo GetInfoByEfrsbMessageNumber(string efrsbMessageNumber);
    }
}
