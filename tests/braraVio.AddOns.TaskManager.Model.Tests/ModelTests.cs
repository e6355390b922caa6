/*
 * Unit tests of the task manager's model, built from three shared static values: the group Sales,
 * the user Admin who belongs to it, and the user Meier. The filter tests either run a Filter's
 * specification over a fixed array of tasks with LINQ, so the expected subjects come out in array
 * order, or save a filter's settings and load them into a fresh filter. The other tests each fix
 * one rule: a duplicate keeps its dates, an alarm keeps a chosen remind time, and a weekly repeat
 * without a weekday has no next task.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using braraVio.AddOns.TaskManager.Model;
using Xunit;

namespace braraVio.AddOns.TaskManager.Model.Tests
{
    public class ModelTests
    {
        private static readonly Group Sales = new Group("Vertrieb");
        private static readonly User Admin = new User("ADMIN", "Administrator", new List<Group> { Sales });
        private static readonly User Meier = new User("MEIER", "Hans Meier");

        private static Task NewTask(string subject, User responsible, User createdBy)
            => new Task(responsible, createdBy) { Subject = subject };

        [Fact]
        public void Filter_SelectsTheUsersOpenTasks_AndTheOptionsWidenIt()
        {
            var own = NewTask("eigene", Admin, Admin);
            var done = NewTask("erledigt", Admin, Admin);
            done.Status = Status.Complete.ToString();
            var delegated = NewTask("delegiert", Meier, Admin);
            var foreign = NewTask("fremd", Meier, Meier);
            var group = new Task(User.EmptyUser(), Meier) { Subject = "Gruppe", ResponsibleGroup = Sales };
            var tasks = new[] { own, done, delegated, foreign, group };

            var filter = new Filter { ShowForResponsibleUser = Admin };
            // Admin's default view holds his own open task and the task of his group Sales. It
            // leaves out the completed task, the one he delegated to Meier, and Meier's own task.
            Assert.Equal(new[] { "eigene", "Gruppe" }, tasks.Where(filter.GetSpecification().IsSatisfiedBy).Select(t => t.Subject));

            filter.ToggleShowCompletedTasks();
            filter.ToggleShowDelegatedTasks();
            // The two toggles bring back the completed and the delegated task. Meier's own task
            // stays out, since Admin neither holds it nor created it.
            Assert.Equal(new[] { "eigene", "erledigt", "delegiert", "Gruppe" }, tasks.Where(filter.GetSpecification().IsSatisfiedBy).Select(t => t.Subject));

            own.Category = "Vertrieb";
            filter.ShowForSpecifiedCategories = "Vertrieb";
            // A category narrows the widened view: only the task given that category is left, and
            // the group task, which has none, drops out.
            Assert.Equal(new[] { "eigene" }, tasks.Where(filter.GetSpecification().IsSatisfiedBy).Select(t => t.Subject));
        }

        [Fact]
        public void Filter_RoundTripsThroughTheUserSettings()
        {
            var filter = new Filter { ShowForResponsibleUser = Admin, ShowForSpecifiedCategories = "Vertrieb; Messe", ShowUpcomingTasks = 7 };
            filter.ToggleShowCompletedTasks();
            filter.ToggleShowGroupTasks();
            filter.SaveFilterSettings();

            var loaded = new Filter { ShowForResponsibleUser = Admin };
            // A fresh filter for the same user reads back what was saved. ShowUserTasks was never
            // toggled and stays on, and a window of 7 upcoming days is expected to read as next
            // week.
            loaded.LoadFilterSettings();
            Assert.True(loaded.ShowCompletedTasks);
            Assert.False(loaded.ShowGroupTasks);
            Assert.True(loaded.ShowUserTasks);
            Assert.Equal("Vertrieb; Messe", loaded.ShowForSpecifiedCategories);
            Assert.Equal(7, loaded.ShowUpcomingTasks);
            Assert.True(loaded.UpcomingTasksNextWeek);
        }

        [Fact]
        public void Duplicate_KeepsTheStartAndEndDates()
        {
            var task = NewTask("Messe", Admin, Admin);
            task.StartDate = new DateTime(2020, 3, 1);
            task.EndDate = new DateTime(2020, 3, 4);

            var copy = task.Duplicate(task);

            Assert.Equal(new DateTime(2020, 3, 1), copy.StartDate);
            Assert.Equal(new DateTime(2020, 3, 4), copy.EndDate);
        }

        [Fact]
        public void Alarm_KeepsAChosenRemindTimeDaysBeforeItsEnd()
        {
            var alarm = new Alarm(true, true, true, true, true, true, true, true, true, true, true, true, true, null) { EndDate = new DateTime(2030, 3, 14, 10, 0, 0) };
            alarm.RemindTime = new DateTime(2030, 3, 11, 9, 0, 0);
            Assert.Equal(new DateTime(2030, 3, 11, 9, 0, 0), alarm.RemindTime);
        }

        [Fact]
        public void WeeklyRepeat_WithNoWeekdayYet_HasNoNextTask()
        {
            var repeat = new Repeat { RepeatType = RepeatType.Every_week, RepeatEvery = 1, RepeatEndDate = new DateTime(2030, 3, 14) };
            // With no weekday chosen yet, the weekly repeat gives an empty string instead of a
            // date.
            Assert.Equal("", repeat.NextTask);
        }
    }
}
