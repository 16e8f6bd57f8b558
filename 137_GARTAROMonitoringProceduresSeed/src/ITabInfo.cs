/*
 * Declares a COM-visible contract for a tab that exposes identifying names, a page URI and
 * origins, plus callbacks for initialization and settings changes.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace GARTARO.MonitoringProcedures.Seed
{
  /// <summary>
  /// ComVisible lets COM clients see this interface and call into it.
  /// </summary>
  [ComVisible(true)]
  public interface ITabInfo
  {
    string TabName { get; }
    string IFrameName { get; }
    string HostObjectName { get; }
    Uri TabHtmlURI { get; }
    IEnumerable<Uri> Origins { get; }

    void OnTabInit(IWebScriptExecutor scriptExecutor,
            Form formMonitoringProcedures,
            IMonitoringProceduresSettings settings);

    void OnUpdateSettings(IMonitoringProceduresSettings settings);              
  }
}
