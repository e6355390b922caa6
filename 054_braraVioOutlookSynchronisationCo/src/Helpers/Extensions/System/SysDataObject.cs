using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Windows;
using braraVio.Outlook.Synchronisation.API.Interfaces.Gateways.Capabilities;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Components.DragDrop;

namespace braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.System;

/// <summary>
///     Gets a hidden CompositeDataType when accessing the current drag'n'drop object using
///     <see cref="GetManagedDataObject(DataObject)" />, or access directly <see cref="IReadOnlyCompositeDataType" /> using
///     <see cref="TryGetExportableObjects" />
/// </summary>
public static class SysDataObject
{
    /// <summary>
    /// Gets the managed data object from the specified DataObject.
    /// </summary>
    /// <param name="dataObject">The DataObject containing the managed data object.</param>
    /// <returns>The managed data object if found, null otherwise.</returns>
    public static object GetManagedDataObject(this DataObject dataObject)
    {
        // Reaches WPF's non-public "_innerData" field in two steps. If either field is missing,
        // the result is null.
        var field = typeof(DataObject).GetField("_innerData", BindingFlags.NonPublic | BindingFlags.Instance);

        if (field == null)
        {
            return null;
        }

        // If the first field holds null, GetType throws.
        var innerVoleInternalDataObjectInstance = field.GetValue(dataObject);
        var innerVoleInternalDataObjectInnerDataField = innerVoleInternalDataObjectInstance.GetType()
            .GetField("_innerData", BindingFlags.NonPublic | BindingFlags.Instance);

        if (innerVoleInternalDataObjectInnerDataField == null)
        {
            return null;
        }

        return innerVoleInternalDataObjectInnerDataField.GetValue(innerVoleInternalDataObjectInstance);
    }

    /// <summary>
    /// Tries to get the exportable objects from the DataObject.
    /// </summary>
    /// <param name="dataObject">The DataObject instance.</param>
    /// <param name="exportables">The output parameter for the exportable objects.</param>
    /// <returns><c>true</c> if the exportable objects are found, otherwise <c>false</c>.</returns>
    public static bool TryGetExportableObjects(this DataObject dataObject, out IEnumerable<IFileable> exportables)
    {
        var managedDataObject = GetManagedDataObject(dataObject);

        // Returns false when the drag data is not the shared composite type.
        if (managedDataObject is not IReadOnlyCompositeDataType compositeDataType)
        {
            exportables = null;
            return false;
        }

        // Individual IFileable entries are tried first, then a single stored collection of them.
        exportables = compositeDataType.FindDataObjects<IFileable>();
        if (exportables is not null && exportables.Any())
        {
            return true;
        }

        exportables = compositeDataType.FindDataObject<IEnumerable<IFileable>>();
        return exportables is not null && exportables.Any();
    }
}
