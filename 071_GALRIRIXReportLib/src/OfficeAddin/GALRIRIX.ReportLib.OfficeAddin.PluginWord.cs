/*
 * Builds this add-in's toolbar in a Word application. The constructor creates a controller of the
 * given type, passing the Word object to it. UpdateControls finds the toolbar or adds a new one at
 * the top, then fills it from the controller's actions and buttons. DeleteBar hides and removes
 * the toolbar if one is found.
 */
using System;

using Word = Microsoft.Office.Interop.Word;
using Office = Microsoft.Office.Core;

namespace GALRIRIX.ReportLib.OfficeAddin
{
    public class PluginWord
    {
        private Word.Application _word;
        private BaseWordController _controller;

        /// <summary>
        /// Панель содержащая дополнительные меню
        /// </summary>
        public Office.CommandBar APPToolBar;

        public PluginWord(Word.Application word, Type klass)
        {
            _word = word;
            // klass must derive from BaseWordController and have a constructor taking the Word
            // application object; otherwise creation or the cast throws.
            _controller = (BaseWordController)Activator.CreateInstance(klass, new object[] { word });
        }

        public void Init()
        {
            this.UpdateControls();
        }

        /// <summary>
        /// Обновление панели приложения
        /// </summary>
        public void UpdateControls()
        {
            Office.CommandBars cmdBars = _word.CommandBars;
            APPToolBar = ToolBarHelper.FindBar(cmdBars);

            // A bar is added only when none is found, so a later call reuses the existing bar.
            if (APPToolBar == null)
            {
                APPToolBar = cmdBars.Add(
                    PluginConfig.TheInstance.BarKey,
                    Office.MsoBarPosition.msoBarTop,
                    System.Reflection.Missing.Value,
                    System.Reflection.Missing.Value);
                APPToolBar.Name = PluginConfig.TheInstance.BarName;
                APPToolBar.Visible = true;
            }
            ToolBarHelper.CreateCommandBarControl(APPToolBar, _controller, _controller.ToolBarActions, _controller.Buttons);
            _controller.InitCheckedGroups();
        }

        /// <summary>
        /// Удаление панели приложения
        /// </summary>
        public void DeleteBar()
        {
            Office.CommandBar tb = ToolBarHelper.FindBar(_word.CommandBars);
            if (tb != null)
            {
                tb.Visible = false;
                tb.Delete();
            }
        }

        public void SetEvents()
        {
        }

    }
}
