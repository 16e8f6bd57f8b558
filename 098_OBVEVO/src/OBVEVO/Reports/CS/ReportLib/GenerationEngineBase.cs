using System;

namespace OBVEVO.Reports.CS.ReportLib 
{
	/// <summary>
	/// Базовый класс для автоматических вычислений в документе
	/// Вычисления производятся на основе элемента <code>ALGORITHM</code>
	/// </summary>
	public abstract class GenerationEngineBase 
	{
		/// <summary>
		/// Редактор 
		/// </summary>
		protected IDocumentEditor _editor;

		/// <summary>
		/// Контроллер процесса
		/// </summary>
		protected IGenerationController _controller;

		/// <summary>
		/// Электронная форма документа
		/// </summary>
		protected IDocument _document;
		
		/// <summary>
		/// Контроллер запросил прерывание
		/// </summary>
        protected bool _IsInterrupted()
		{
			if (_controller.IsInterrupted()) 
			{
                // The editor is closed as soon as an interrupt is seen, so callers must not use it
                // afterwards.
                _editor.Quit();
				return true;
			} 
			return false;
		}

        /// <summary>
        /// Builds "AppPrefix.baseName.Name" and drops any part that is empty. For example "app", ""
        /// and "x" give "app.x".
        /// </summary>
        protected string GetPrefix(IElement elem, string baseName)
        {
            string prefix = "";
            if (Config.TheInstance.AppPrefix != String.Empty)
            {
                prefix += String.Format("{0}.", Config.TheInstance.AppPrefix);
            }
            if (baseName != String.Empty)
            {
                prefix += String.Format("{0}.", baseName);
            }
            prefix += elem.Name;
            return prefix;
        }

        protected string GetBaseName(IElement elem, string prefix)
        {
            var baseName = elem.Name;
            var preprefix = String.Format("{0}.", Config.TheInstance.AppPrefix);
            // Strips a leading "AppPrefix." from the prefix. When it is absent, the element's own
            // name is returned. When AppPrefix is empty the whole prefix is returned.
            if (Config.TheInstance.AppPrefix == String.Empty)
            {
                baseName = prefix;
            }
            else if (prefix.StartsWith(preprefix))
            {
                baseName = prefix.Substring(preprefix.Length, 
                    prefix.Length - preprefix.Length);
            }
            return baseName;
        }
    }
}
