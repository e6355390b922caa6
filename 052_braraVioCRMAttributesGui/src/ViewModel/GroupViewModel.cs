/*
 * Root-level tree node for one group, created with no parent. The eager constructor builds the
 * whole subtree at once through the eager AttributeViewModel constructor. The repository
 * constructor defers loading: on first expansion LoadChildren fetches the group's attributes from
 * the repository, adds the group's own attributes whose name is not among them, and hands the
 * repository to each attribute node so its values also load lazily.
 */
using braraVio.CRM.Attributes.DataAccess;
using braraVio.CRM.Attributes.DataModel;
using braraVio.CRM.Attributes.Gui.Resources.Localization;
using System;
using System.Collections.Generic;
using System.Linq;

namespace braraVio.CRM.Attributes.Gui.ViewModel
{
    public class GroupViewModel : TreeViewItemViewModel
    { 
        private readonly Group _group;
        private readonly DbRepository _repository;
        /// <summary>
        /// Holds the group's own attributes for the merge in LoadChildren; only set by the
        /// repository constructor.
        /// </summary>
        private IList<DataModel.Attribute> _currentValues;

        public GroupViewModel(Group group) : base(null, false)
        {
            _group = group;
            IsInSet = group.IsInSet;

            foreach (var attribute in group.Attributes)
            {
                Children.Add(new AttributeViewModel(attribute, this));
            }
        }

        public GroupViewModel(Group group, DbRepository repository) : base(null, true)
        {
            _group = group;
            _repository = repository;
            _currentValues = group.Attributes;
            IsInSet = group.IsInSet;
        }

        public Group Group { get { return _group; } }
        public string GroupName { get { return _group.Name; } }

        /// <summary>
        /// Unlike attribute values, missing attributes are appended: repository [A, B] with current
        /// [B, C] gives [A, B, C], keeping the repository's B.
        /// </summary>
        protected override void LoadChildren()
        {
            if (_repository != null)
            {
                var attributes = _repository.GetAttributes(_group).ToList();

                foreach (var currentAttribute in _currentValues)
                {
                    var result = attributes.Find(p => p.Name == currentAttribute.Name);
                    if(result == null)
                    {
                        attributes.Add(currentAttribute);
                    }
                }

                foreach (var av in attributes)
                {
                    // Passing the repository on makes each attribute node lazy, so its values are
                    // only queried when that attribute is expanded.
                    Children.Add(new AttributeViewModel(av, this, _repository));
                }
            }
        }
    }
}
