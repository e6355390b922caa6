using System.Collections.ObjectModel;
using System.Linq;
using System.Runtime.Serialization;
using braraVio.CRM.AttributeFilterWizard.Model;
using braraVio.CRM.AttributeFilterWizard.UI.ViewModels;
using Xunit;

// 041's filter list: the entries the user double-clicks from the tree into the filter, their counts, the
// AND offer and the marks in the tree. The view model's constructor loads the tree through 124's
// TableManager, whose OLE DB connection Mono does not implement, so the view model is made without it and
// given the tree that TableManager.GetNodes builds (table → group → attribute → value).
public class FilterListTests
{
    private static NodeViewModel Node(string name, NodeViewModel parent, int count = 0)
    {
        var node = new NodeViewModel { Name = name, Parent = parent, Count = count, IsValid = true, AttributeTableName = "Adressmerkmale" };
        parent?.Children.Add(node);
        return node;
    }

    private static NodeViewModel Tree(string table)
    {
        var products = Node("Produkte", Node("Interessen", Node(table, null), 8), 8);
        Node("CRM", products, 5);
        Node("ERP", products, 3);
        return products.Parent.Parent;
    }

    private static NodeViewModel Products(MainViewModel vm, string table = "Adressen")
        => vm.TreeItems.Single(t => t.Name == table).Children[0].Children[0];

    [Fact]
    public void AddsValuesAndAttributesCountingEachRecordOnce_AndOffersAndOnlyWithinOneTable()
    {
        var vm = (MainViewModel)FormatterServices.GetUninitializedObject(typeof(MainViewModel));
        vm.FilterItems = new ObservableCollection<AttributeFilter>();
        vm.TreeItems = new[] { Tree("Adressen"), Tree("Projekte") }.ToList();
        Assert.Equal(16, vm.AttributeCount);
        Assert.Equal(4, vm.NodeCount);

        vm.AddFilterItems(Products(vm).Children[0]);
        vm.AddFilterItems(Products(vm));
        vm.AddFilterItems(Products(vm).Children[0]);
        vm.AndCondition = true;

        // The whole attribute covers its value entry: 8 records, not 13; the value is not added twice.
        Assert.Equal(new[] { "CRM", null }, vm.FilterItems.Select(f => f.Value));
        Assert.True(vm.FilterItems[0].IsUseless);
        Assert.Equal(8, vm.FilterAttributeCount);
        Assert.True(Products(vm).Children.All(v => v.IsUsed));
        Assert.True(vm.AndCondition);

        vm.AddFilterItems(Products(vm, "Projekte").Children[1]);
        Assert.False(vm.IsConditionAvailable);
        Assert.False(vm.AndCondition);

        // Removing the attribute (as the window does) brings its value entry back and unmarks the attribute.
        var attribute = vm.FilterItems[1];
        vm.UpdateAttributeFilterState(attribute);
        vm.FilterItems.Remove(attribute);
        vm.RefreshFilterAttributeCount();
        Assert.False(vm.FilterItems[0].IsUseless);
        Assert.Equal(5 + 3, vm.FilterAttributeCount);
        Assert.False(Products(vm).IsUsed);

        // A reload builds new nodes; the remaining entries are marked in them by name.
        vm.TreeItems = new[] { Tree("Adressen"), Tree("Projekte") }.ToList();
        Assert.True(Products(vm).Children[0].IsUsed);
        Assert.True(Products(vm, "Projekte").Children[1].IsUsed);
        Assert.False(Products(vm).Children[1].IsUsed);
    }
}
