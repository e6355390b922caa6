/*
 * Holds a sum expression definition. It keeps the expression text, a condition and a group-by
 * expression as plain strings, an option value, and the table it applies to. The table is stored
 * both as an object and as its ObjectId. The property group is always built new and is never
 * fetched from storage.
 */
using System;
using braraVio.Common.Extensions;
using braraVio.Data.Contracts;
using braraVio.Data.Contracts.Entity;
using braraVio.Data.Shared;
using braraVio.Metadata.Contracts;
using braraVio.Metadata.Contracts.ComponentModel;
using Newtonsoft.Json;

namespace braraVio.Metadata.Shared
{
    public class SumExpression : BaseWithTitle, ISumExpression
    {
        /// <summary>
        /// Named SumExpression.&lt;ObjectId without braces&gt;. This name labels the group built in
        /// LoadPropertyGroup.
        /// </summary>
        public override string GroupName => $"SumExpression.{ObjectId.ToStringWithoutBraces()}";

        protected override IPropertyGroup LoadPropertyGroup()
        {
            return new PropertyGroup(ObjectId, GroupName, false);
        }

        private string _expression;


        public string Expression
        {
            get { return _expression; }
            set { SetPropertyValue(ref _expression, value, "Expression"); }
        }

        private string _conditionExpression;


        public string ConditionExpression
        {
            get { return _conditionExpression; }
            set { SetPropertyValue(ref _conditionExpression, value, "ConditionExpression"); }
        }

        private string _groupByExpression;


        public string GroupByExpression
        {
            get { return _groupByExpression; }
            set { SetPropertyValue(ref _groupByExpression, value, "GroupByExpression"); }
        }

        private SumExpressionOption _options;


        public SumExpressionOption Options
        {
            get { return _options; }
            set { SetPropertyValue(ref _options, value, "Options"); }
        }

        private ITableDetails _table;


        public ITableDetails Table
        {
            get { return _table; }
            set
            {
                // Also writes TableObjectId from the table, setting it to null when the table is
                // null. Assigning TableObjectId directly does not change Table.
                SetPropertyValue(ref _table, value, "Table");
                SetPropertyValue(ref _tableObjectId, value?.ObjectId, "Table");
            }
        }

        private Guid? _tableObjectId;
        public Guid? TableObjectId
        {
            get { return _tableObjectId; }
            set { SetPropertyValue(ref _tableObjectId, value, "TableObjectId"); }
        }

        bool IDataEntityBase.IsNew => IsNew;
    }
}
