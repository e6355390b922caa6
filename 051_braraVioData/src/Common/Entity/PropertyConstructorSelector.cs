/*
 * Lets Autofac choose which constructor to call. A lone binding is returned at once. Otherwise
 * constructors that take an IDataProperty are dropped and the one with the most parameters wins.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using Autofac.Core;
using Autofac.Core.Activators.Reflection;

using braraVio.Common.Diagnostics;
using braraVio.Data.Contracts.Entity;

namespace braraVio.Data.Common.Entity
{
  public class PropertyConstructorSelector : IConstructorSelector
  {
    #region Implementation of IConstructorSelector

    public BoundConstructor SelectConstructorBinding
    (BoundConstructor[] constructorBindings, IEnumerable<Parameter> parameters)
    {
      Guard.ArgumentNotNull(constructorBindings, "constructorBinding");

      if ( constructorBindings.Length == 1 ) { return constructorBindings[0]; }

      // For example, with bindings of 0, 1 and 2 parameters plus a copy constructor, the
      // 2-parameter binding is chosen.
      var bindings = constructorBindings
       .Where
        (b => !b.TargetConstructor.GetParameters().Select(p => p.ParameterType)
                .Contains(typeof(IDataProperty)))
       .Select
        (binding => new
        {
          Binding = binding, ConstructorParameterLength = binding.TargetConstructor
                                                                 .GetParameters().Length
        })
       .ToArray();

      // Max throws InvalidOperationException when every constructor takes an IDataProperty and the
      // filtered array is empty.
      var queryMax = bindings.Max(binding => binding.ConstructorParameterLength);
      var result   = bindings.Where(binding => binding.ConstructorParameterLength == queryMax)
                             .Select(ctor => ctor.Binding)
                             .ToArray();

      if ( result.Length == 1 ) { return result[0]; }

      // Two or more bindings that tie on the highest parameter count end here.
      throw new DependencyResolutionException("Unable to find constructor");
    }

    #endregion
  }
}
