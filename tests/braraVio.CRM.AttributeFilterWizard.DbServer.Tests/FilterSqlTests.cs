/*
 * Checks the SQL condition that selects records for attribute filters by calling TableManager's
 * private static GetFilterCondition through reflection with a collection of filters and comparing
 * the string it returns.
 */
using System.Collections.ObjectModel;
using System.Reflection;
using braraVio.CRM.AttributeFilterWizard.DbServer;
using braraVio.CRM.AttributeFilterWizard.Model;
using Xunit;

public class FilterSqlTests
{
    // The WHERE condition of the statements that mark the records (TableManager.MarkRecords); it
    // is built before any statement reaches SQL Server.
    private static string FilterCondition(params AttributeFilter[] filters)
        => (string)typeof(TableManager).GetMethod("GetFilterCondition", BindingFlags.NonPublic | BindingFlags.Static)
            .Invoke(null, new object[] { new ObservableCollection<AttributeFilter>(filters) });

    [Fact]
    public void FilterCondition_JoinsTheFiltersWithOrAndQuotesTheirValues()
    {
        var value = new AttributeFilter { Table = "Adressen", Group = "Interessen", Attribute = "Produkte", Value = "O'Neill", IsValid = true };
        var group = new AttributeFilter { Table = "Adressen", Group = "Status", IsValid = false };
        // Because it is marked IsUseless, this entry is absent from the expected condition. The
        // valid value and the invalid group entry each give one parenthesised clause, joined by
        // OR, and the apostrophe in O'Neill comes out doubled.
        var covered = new AttributeFilter { Table = "Adressen", Group = "Status", Attribute = "Kundenstatus", IsUseless = true };

        Assert.Equal("((TableName='Adressen' AND Gruppe='Interessen' AND Merkmal ='Produkte' AND Wert ='O''Neill' AND Valid =1)"
            + " OR (TableName='Adressen' AND Gruppe='Status'   AND Valid =0))", FilterCondition(value, covered, group));
        Assert.Equal("", FilterCondition());
    }
}
