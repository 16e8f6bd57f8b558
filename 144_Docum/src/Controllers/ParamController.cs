/*
 * Opens a modal form for editing one parameter row and returns its dialog result. An exception
 * while creating or showing the form is logged and reported as Cancel, so callers handle a failure
 * like a user cancel.
 */
using System;
using System.Windows.Forms;
using Docum.Forms;
using log4net;
using OBVEVO.Data.InternalDS;

namespace Docum.Controllers
{
    /// <summary>
    /// Контроллер по работе с параметрами
    /// </summary>
    public class ParamController
    {
        /// <summary>
        /// Интерфейс лога
        /// </summary>
        private static readonly ILog Logger = LogManager.GetLogger(typeof(ParamController));

        /// <summary>
        /// Открытие диалога редактирования параметра
        /// </summary>
        public static DialogResult ShowFormChangeValue(PropsRow propsRow)
        {
            try
            {
                // The using disposes the form once ShowDialog returns, since closing a modal form
                // does not dispose it.
                using (var formParamChangeValue = new FormParamChangeValue(propsRow))
                {
                    return formParamChangeValue.ShowDialog();
                }
            }
            catch (Exception ex)
            {
                Logger.Error("Произошла ошибка при редактировании параметра", ex);
                return DialogResult.Cancel;
            }
        }
    }
}
