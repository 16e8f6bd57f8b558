/*
 * Contract for a controller that exposes its author id and the tabs it builds.
 */
using System;
using System.Collections.Generic;

namespace GARTARO.BackgroundTasks.Interfaces
{
    public interface IBackgroudTasksController
    {
        Guid AuthorId { get; }

        IEnumerable<ITabInfo> Tabs { get; set; }

        IEnumerable<ITabInfo> GetTabs();
    }
}
