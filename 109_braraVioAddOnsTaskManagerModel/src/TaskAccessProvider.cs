/*
 * Wraps a task repository and forwards every call to it. It also subscribes to PropertyChanged on
 * each task it hands out through GetById, GetAll and both GetTasks overloads. The handler keeps
 * derived state in step: DoneInPercent reaching 100 records the current user from the user
 * repository as DoneBy, and a move to ReadyMade marks the task unread unless its creator is the
 * one who finished it. Tasks passed to Insert or Update are not subscribed here.
 */
using System;
using System.Collections.Generic;
using braraVio.AddOns.TaskManager.Model.Specifications;

namespace braraVio.AddOns.TaskManager.Model
{       
    public sealed class TaskAccessProvider : ITaskRepository
    {
        private readonly ITaskRepository _taskRepository;
        private readonly IUserRepository _userRepository;

        #region public members

        public TaskAccessProvider(ITaskRepository taskRepository, IUserRepository userRepository)
        {
            _taskRepository = taskRepository;
            _userRepository = userRepository;
        }

        public ITask GetById(Guid id)
        {
            var task = _taskRepository.GetById(id);

            // When the repository finds no task, null is returned and nothing is subscribed.
            if (task != null)
                task.PropertyChanged += task_PropertyChanged;

            return task;
        }

        public IList<ITask> GetAll()
        {
            var tasks = _taskRepository.GetAll();

            foreach (var task in tasks)
                task.PropertyChanged += task_PropertyChanged;

            return tasks;
        }

        public int Count()
        {
            return _taskRepository.Count();
        }

        public void Insert(ITask task)
        {
            _taskRepository.Insert(task);
        }

        public void Update(ITask task)
        {
            _taskRepository.Update(task);
        }

        public void Delete(ITask task)
        {
            _taskRepository.Delete(task);
        }

        public void DeleteAll()
        {
            _taskRepository.DeleteAll();
        }

        public IList<ITask> GetTasks(Filter filter)
        {
            var tasks = _taskRepository.GetTasks(filter);

            foreach (var task in tasks)
                task.PropertyChanged += task_PropertyChanged;

            return tasks;
        }

        public IList<ITask> GetTasks(CompositeTaskSpecification specification)
        {
            var tasks = _taskRepository.GetTasks(specification);

            foreach (var task in tasks)
                task.PropertyChanged += task_PropertyChanged;

            return tasks;
        }

        public int GetCountForSpecification(CompositeTaskSpecification specification)
        {
            return _taskRepository.GetCountForSpecification(specification);
        }

        public void SetAsRead(Guid taskId)
        {
            _taskRepository.SetAsRead(taskId);
        }

        public void SetAsUnRead(Guid taskId)
        {
            _taskRepository.SetAsUnRead(taskId);
        }

        #endregion

        #region private members

        /// <summary>
        /// Do some action according to the changed property
        /// </summary>
        private void task_PropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
        {
            // The handler is private and attached only to tasks returned above, so the sender is
            // an ITask.
            var task = sender as ITask;

            switch (e.PropertyName)
            {
                //The property 'DoneInPercent' was changed to 100 ? Mark as 'done' then.
                case "DoneInPercent":
                
                    // Any other value, for example reopening a task at 80, resets DoneBy to the
                    // empty user.
                    if (task.DoneInPercent == 100)
                        task.DoneBy = _userRepository.GetCurrentUser();
                    else
                        task.DoneBy = User.EmptyUser();
                    break;

                case "Status":
                    // This check relies on DoneBy being kept current by the DoneInPercent case. A
                    // creator who completed their own task does not get an unread flag. If setting
                    // DoneBy or UnRead raises PropertyChanged again, those names match no case, so
                    // the handler stops there.
                    if (task.Status == Status.ReadyMade.ToString() && !task.CreatedBy.Equals(task.DoneBy))
                        task.UnRead = true; //Create the 'unread' information
                    break;
            }           
        }
        #endregion
    }
}
