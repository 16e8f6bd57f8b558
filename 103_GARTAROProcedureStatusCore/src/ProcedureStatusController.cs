/*
 * Loads, prepares and stores the completion data of a manager procedure. Records are read and
 * written through the data object. The bridge supplies the register message text, opens the
 * message data form, creates or removes the linked register request, and sends statistics. On
 * load, the record gets fresh register text. A fixed release conclusion is also set when the
 * status is not Completed.
 */
using System;
using System.Text;
using System.Windows.Forms;

using OBVEVO.Domain.ManagerProcedure;

using GARTARO.ProcedureStatus.Interfaces;

namespace GARTARO.ProcedureStatus.Core
{
    public class ProcedureStatusController : IProcedureStatusController
    {
        private readonly IProcedureStatusData _dao;

        private readonly IProcedureStatusBridge _bridge;

        public ProcedureStatusController( IProcedureStatusData dao, IProcedureStatusBridge bridge )
        {
            _dao      = dao;
            _bridge   = bridge;
        }

        /// <inheritdoc />
        public ManagerProcedureFinishModel GetProcedureFinishInfo(Guid manProcId, bool isRD)
        {
            ManagerProcedureFinishModel _model = _dao.GetManagerProcedureFinishById( manProcId ); 
            // A missing record gives null, which is returned as is with no text set. Otherwise the
            // register text is always rebuilt through the bridge, replacing whatever the record
            // held.
            if ( _model != null )
                _model.EfrsbText = PrepareEfrsbMessage( _model, isRD );
            
            //Если статус не "Завершение реализации имущества", то получаем дефолтный шаблонный текст
            if ( _model != null && _model.ProcedureFinishStatus != ProcedureFinishStatus.Completed )
                _model.ReleaseText = GetDefaultReleaseText();

            return _model;
        }
        
        /// <inheritdoc />
        public string PrepareEfrsbMessage(ManagerProcedureFinishModel model, bool isRd)
        {
            // Only the procedure id and status of the model are passed on, so the model must not
            // be null.
            return _bridge.GetEfrsbText( model.ManProcId, model.ProcedureFinishStatus, isRd );
        }
        
        /// <summary>
        /// Получить дефолтный шаблонный текст для вывода о финальном итоге реализации имущества
        /// </summary>
        /// <returns>Строку с дефолтным текстом для поля "Выводы финального отчета"</returns>
        private string GetDefaultReleaseText()
        {
            // The text is the same for every model. Only records whose status is not Completed
            // receive it.
            StringBuilder sb = new StringBuilder();
            
            sb.Append( "требований кредиторов, предусмотренных пунктами 5 и 6 статьи 213.28 Федерального закона от " );
            sb.Append( "26.10.2002 № 127-ФЗ «О несостоятельности (банкротстве)», а также требований, о наличии " );
            sb.Append( "которых кредиторы не знали и не должны были знать к моменту принятия определения о " );
            sb.Append( "завершении реализации имущества гражданина." );
            
            return sb.ToString();
        }
        
        /// <inheritdoc />
        public string OpenEfrsbMessageDataForm(ManagerProcedureFinishModel model, bool isRD, IWin32Window owner)
        {
            return _bridge.OpenEfrsbMessageDataForm( model, isRD, owner );
        }
        
        /// <inheritdoc />
        public void SaveProcedureFinishData(ManagerProcedureFinishModel model, bool isRd)
        {
            // A status of Active means no completion was chosen, so the stored completion
            // data and its linked register request are removed instead of saved.
            if ( model.ProcedureFinishStatus != ProcedureFinishStatus.Active )
            {
                // The register request is handled before the record is stored, so if this call
                // throws, the record is not written.
                _bridge.CreateOrUpdateEfrsbDemand( model, isRd );
                _dao.CreateOrUpdateProcedureFinish( model );
            }
            else
            {
                // Both removals use the same procedure id. The record is deleted before the linked
                // request.
                _dao.DeleteProcedureFinishAndUpdateManagerProcedure( model.ManProcId );
                _bridge.DeleteLinkedEfrsbDemand( model.ManProcId );
            }
        }
        
        /// <inheritdoc />
        public void SendStatistic(int markNumber)
        {
            // The mark number is passed to the bridge unchecked.
            _bridge.SendStatistic( markNumber );
        }
    }
}
