/*
 * Builds the root group nodes once, in the constructor, either from a given group list alone or
 * from the repository merged with that list. Groups is not rebuilt afterwards, so later changes to
 * the list or the repository do not show up in it.
 */
using braraVio.CRM.Attributes.DataAccess;
using braraVio.CRM.Attributes.DataModel;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;

namespace braraVio.CRM.Attributes.Gui.ViewModel
{
    public class MainViewModel
    {
        private Collection<GroupViewModel> _groupViewModelCollection;
        private IList<Group> _groupList;
        private DbRepository _repository;

        public MainViewModel(IList<Group> groupList)
        {
            _groupList = groupList;
            _groupViewModelCollection = GetGroups();
        }

        public MainViewModel(DbRepository repository, IList<Group> currentValues)
        {
            _repository = repository;
            _groupList = currentValues;
            _groupViewModelCollection = GetGroups();
        }

        public Collection<GroupViewModel> Groups { get { return _groupViewModelCollection; } }

        /// <summary>
        /// Repository mode takes precedence and yields lazy group nodes; otherwise the given groups
        /// are wrapped eagerly, building their full subtrees now. With neither a repository nor a
        /// list, Groups is null.
        /// </summary>
        private Collection<GroupViewModel> GetGroups()
        {
            if (_repository!= null)
            {
                var groupList = _repository.GetGroups().ToList();

                // In repository mode the given list is enumerated without a null check, so it must
                // not be null; groups are matched by Name and missing ones are appended after the
                // repository's groups.
                foreach (var currentGroup in _groupList)
                {
                    var result = groupList.Find(p => p.Name == currentGroup.Name);
                    if (result == null)
                    {
                        groupList.Add(currentGroup);
                    }
                }

                return new Collection<GroupViewModel>(groupList.Select(g => new GroupViewModel(g, _repository)).ToList());
            }

            if (_groupList != null)
            {
                return new Collection<GroupViewModel>(_groupList.Select(g => new GroupViewModel(g)).ToList());
            }
            return null;
        }
    }
}
