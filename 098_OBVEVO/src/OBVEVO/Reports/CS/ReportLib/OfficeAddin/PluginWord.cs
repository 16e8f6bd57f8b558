/*
 * Attaches the add-in's toolbar and document events to a running Word instance through a
 * controller created by reflection. The constructor builds the controller. UpdateControls, which
 * Init also runs, finds or creates the toolbar named in PluginConfig and fills it from the
 * controller's action list and button table. SetEvents hooks the save and close handlers and then
 * calls the controller's Loading step, and DeleteBar removes the toolbar again.
 */
using Microsoft.Office.Core;
using System;
using System.Reflection;
using Word = Microsoft.Office.Interop.Word;

namespace OBVEVO.Reports.CS.ReportLib.OfficeAddin
{
    public class PluginWord
    {
        private Word.Application _word;
        private BaseWordController _controller;
        public CommandBar APPToolBar;
        public PluginWord(Word.Application word, Type klass)
        {
            _word = word;
            // klass has to derive from BaseWordController and have a public constructor taking the
            // Word application, or this cast or CreateInstance throws.
            _controller = (BaseWordController) System.Activator.CreateInstance(klass, new object[] {word});
        }

        public void Init()
        {
            UpdateControls();
        }

        public void UpdateControls()
        {
            CommandBars cbBars = _word.CommandBars;
            APPToolBar = ToolBarHelper.FindBar(cbBars);
            if (APPToolBar == null)
            {
                // A new bar is added under BarKey and then renamed to BarName, because FindBar and
                // DeleteBar look bars up by BarName.
                APPToolBar = cbBars.Add(PluginConfig.TheInstance.BarKey, MsoBarPosition.msoBarTop, Missing.Value, Missing.Value);
                APPToolBar.Name = PluginConfig.TheInstance.BarName;
                APPToolBar.Visible = true;
            }


            ToolBarHelper.CreateCommandBarControl(APPToolBar, _controller,
                                                  _controller.ToolBarActions, _controller.Buttons);
            // Runs only after every control has been created or refreshed by the call above.
            _controller.InitCheckedGroups();
        }

        public void DeleteBar()
        {
            CommandBar cbaAPPToolBar = ToolBarHelper.FindBar(_word.CommandBars);
            if (cbaAPPToolBar != null)
            {
                cbaAPPToolBar.Visible = false;
                cbaAPPToolBar.Delete();
            }
        }

        public void SetEvents()
        {
            // The validity marks are taken off before Word saves or closes a document; the shading
            // buttons start pressed as the active window shows the fields.
            ((Word.ApplicationEvents2_Event)_word).DocumentBeforeSave += _controller.m_Word_DocumentBeforeSave;
            ((Word.ApplicationEvents2_Event)_word).DocumentBeforeClose += _controller.m_Word_DocumentBeforeClose;
            _controller.Loading();
        }
    }
}
