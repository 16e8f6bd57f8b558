using System;
using System.Collections;

namespace GALRIRIX.Economic.Import
{
	/// <summary>
	/// Disposable, so callers must dispose the batch once finished with its sources.
	/// </summary>
	public interface ISourceBatch: IDisposable
	{
		IEnumerable GetSourceNames();
		/// <summary>
		/// Returns a source by index among those listed by GetSourceNames.
		/// </summary>
		ISource GetSource(int i);
		string SourceTitle {get;}
		/// <summary>
		/// True when the user should pick the first line to import.
		/// </summary>
		bool WantChooseFirstLine {get;}

		/// <summary>
		/// Подготовить информацию о ItemColumnParser-ах по умолчанию для данного исходника
		/// </summary>
		/// <param name="s"></param>
		void PrepareColumnParsersByDefault(ISource s, SettingsBase settings);
	}
}
