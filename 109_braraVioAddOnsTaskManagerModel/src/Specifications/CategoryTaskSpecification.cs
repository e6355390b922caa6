/*
 * Matches a task or alarm when its semicolon-separated category list shares an entry with a
 * semicolon-separated filter list. Entries are compared after trimming and lowercasing, and an
 * empty filter accepts everything.
 */
using System.Collections.Generic;

namespace braraVio.AddOns.TaskManager.Model.Specifications
{
    /// <summary>
    /// Task or alarm has one of the specified categories.
    /// </summary>
    public class CategoryTaskSpecification : CompositeTaskSpecification
    {
        #region public members
        private readonly string _categoryNone;

        public string Categories { get; private set; }

        public CategoryTaskSpecification(string categories, string categoryNone)
        {
            Categories = categories;
            // Only the none marker is normalized once here; the filter list is parsed again on
            // every call. A null categoryNone throws here.
            _categoryNone = categoryNone.Trim().ToLower();
        }

        public override void Build(IQueryBuilder builder)
        {
            builder.AddCategoryEquals(Categories);
        }

        public override bool IsSatisfiedBy(ITask task)
        {
            // A null or empty filter accepts every item without parsing, while a filter made only
            // of separators, such as ';;', yields no entries and rejects every item.
            if (string.IsNullOrEmpty(Categories)) return true;

            return TaskBelowToCategories(task.Category, Categories);
        }
        public override bool IsSatisfiedBy(IAlarm alarm)
        {
            if (string.IsNullOrEmpty(Categories)) return true;

            return TaskBelowToCategories(alarm.Category, Categories);
        }
        #endregion

        #region private members

        /// <summary>
        /// Both strings are split on ';', blank entries are dropped, and the rest are trimmed and
        /// lowercased. Example: filter ' Work; none' with none marker 'None' gives [work, none]. A
        /// task with category 'Home;WORK ' matches on work, and a task whose category is null,
        /// empty or only separators matches on none.
        /// </summary>
        private bool TaskBelowToCategories(string taskCategory, string categories)
        {
            var categoriesList = new List<string>();
            var arrCategories = categories.Split(';');
            foreach (var category in arrCategories)
                if (!string.IsNullOrEmpty(category.Trim()))
                    categoriesList.Add(category.Trim().ToLower());

            var taskCategoriesList = new List<string>();
            if (!string.IsNullOrEmpty(taskCategory))
            {
                var arrTaskCategories = taskCategory.Split(';');
                foreach (var category in arrTaskCategories)
                    if (!string.IsNullOrEmpty(category.Trim()))
                        taskCategoriesList.Add(category.Trim().ToLower());
            }

            foreach (var categoryInFilter in categoriesList)
            {
                if (taskCategoriesList.Contains(categoryInFilter)) return true;
                else if (categoryInFilter == _categoryNone && taskCategoriesList.Count == 0) return true;
            }

            return false;
        }
        #endregion

    }
}
