// Stand-in for the OrgDb server's Table.Sum, as the calendar service (066) calls it: the sum request
// evaluated on each record that meets the condition, the first result for all of them together
// (without group), then one result per value of the group-by request, ordered by that value
// (count, sum, minimum, maximum, average, variance and standard deviation of the sum request).
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;

namespace braraVio.Interop.DbServer
{
    internal sealed partial class TableImpl
    {
        public Array Sum(object varParserRequestSum, object varParserRequestGroupBy, object varParserRequestCondition, OrgDbSumEnum Options = OrgDbSumEnum.ORGDB_SUM_NORMAL)
        {
            lock (Db.File)
            {
                var records = Records.Where(r => Meets(ConditionRequest(varParserRequestCondition), r)).ToList();
                var values = records.Select(r => (Group: varParserRequestGroupBy == null ? null : ValueAt(varParserRequestGroupBy, r),
                                                  Value: Convert.ToDouble(ValueAt(varParserRequestSum, r), CultureInfo.InvariantCulture))).ToList();
                var results = new List<SumResult> { new SumResultImpl(null, values.Select(v => v.Value).ToList()) };
                if (varParserRequestGroupBy != null)
                {
                    results.AddRange(values.GroupBy(v => Convert.ToString(v.Group, CultureInfo.InvariantCulture))
                        .OrderBy(g => g.Key, StringComparer.OrdinalIgnoreCase)
                        .Select(g => (SumResult)new SumResultImpl(g.First().Group, g.Select(v => v.Value).ToList())));
                }
                return results.ToArray();
            }
        }
    }

    internal sealed class SumResultImpl : SumResult
    {
        private readonly List<double> _values;

        public SumResultImpl(object group, List<double> values) { Group = group; _values = values; }

        public object Group { get; }
        public int Count => _values.Count;
        public double Sum => _values.Sum();
        public double Min => _values.Count == 0 ? 0 : _values.Min();
        public double Max => _values.Count == 0 ? 0 : _values.Max();
        public double Avg => _values.Count == 0 ? 0 : _values.Average();
        public double Var => _values.Count < 2 ? 0 : _values.Sum(v => (v - Avg) * (v - Avg)) / (_values.Count - 1);
        public double StDev => Math.Sqrt(Var);
    }
}
