/*
 * Tree node for one attribute under a group, built in one of two modes. The eager constructor
 * creates value children at once from the attribute's own AttributeValues. The repository
 * constructor starts with a placeholder child, and LoadChildren, called by the base class on first
 * expansion, fetches values from the repository and merges in the attribute's current values by
 * name.
 */
using braraVio.CRM.Attributes.DataAccess;
using braraVio.CRM.Attributes.DataModel;
using braraVio.CRM.Attributes.Gui.Resources.Localization;
using System;
using System.Collections.Generic;
using System.Linq;

namespace braraVio.CRM.Attributes.Gui.ViewModel
{
    public class AttributeViewModel : TreeViewItemViewModel
    {
        private readonly DataModel.Attribute _attribute;
        private readonly DbRepository _repository;
        /// <summary>
        /// Only set by the repository constructor, which is also the only mode in which
        /// LoadChildren does any work.
        /// </summary>
        private IList<AttributeValue> _currentValues;
        public AttributeViewModel(DataModel.Attribute attribute, GroupViewModel parentGroup) : base(parentGroup, false)
        {
            _attribute = attribute;
            IsInSet = attribute.IsInSet;

            foreach(var attributeValue in attribute.AttributeValues)
            {
                Children.Add(new AttributeValueViewModel(attributeValue, this));
            }
        }

        /// <summary>
        /// Passing true makes the base class add the placeholder child that triggers LoadChildren
        /// later.
        /// </summary>
        public AttributeViewModel(DataModel.Attribute attribute, GroupViewModel parentGroup, DbRepository repository) : base(parentGroup, true)
        {
            _attribute = attribute;
            _repository = repository;
            _currentValues = attribute.AttributeValues;
            IsInSet = attribute.IsInSet;
        }

        public DataModel.Attribute Attribute { get { return _attribute; } }
        public string AttributeName { get { return _attribute.Name; } }

        /// <summary>
        /// Current values whose name is missing from the repository result are inserted at index 0
        /// one by one, so repository [A, B] with missing current values [C, D] ends as [D, C, A,
        /// B].
        /// </summary>
        protected override void LoadChildren()
        {
            if(_repository!= null)
            {
                var attributeValues = _repository.GetAttributeValues(_attribute).ToList();

                foreach(var currentValue in _currentValues)
                {
                    // Matching is by Name only; when a name matches, the repository instance is
                    // kept and the current value is dropped.
                    var result = attributeValues.Find(p => p.Name == currentValue.Name);
                    if (result == null)
                    {
                        attributeValues.Insert(0, currentValue);
                    }
                }

                foreach (var av in attributeValues)
                {
                    Children.Add(new AttributeValueViewModel(av, this));
                }
            }
        }
    }
}
