/*
 * Declares one query that returns a list of TaskTemplate objects.
 */
using System.Collections.Generic;

namespace braraVio.AddOns.TaskManager.Model
{
    public interface ITaskTemplateRepository
    {
        IList<TaskTemplate> GetTaskTemplates();
    }
}
