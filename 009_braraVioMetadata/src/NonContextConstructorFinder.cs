/*
 * Autofac constructor finder that offers only public instance constructors with no parameter
 * declared exactly as ContextBase; parameters of types derived from ContextBase still pass.
 */
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using Autofac.Core.Activators.Reflection;
using braraVio.Data.Common;

namespace braraVio.Metadata
{
	internal class NonContextConstructorFinder : IConstructorFinder
	{
	    public IEnumerable<ConstructorInfo> FindConstructors(System.Type targetType)
	    {
	        return targetType.GetConstructors(BindingFlags.Public|BindingFlags.Instance)
	            .Where(constructorInfo => constructorInfo.GetParameters().All(p => p.ParameterType != typeof(ContextBase)))
	            .ToList()
	            ;
	    }

	    /// <summary>
	    /// Explicit interface form, which Autofac calls; it applies the same filter as the public
	    /// method but returns an array.
	    /// </summary>
	    ConstructorInfo[] IConstructorFinder.FindConstructors(System.Type targetType)
		{
			
			return targetType.GetConstructors(BindingFlags.Public|BindingFlags.Instance).Where(
						constructorInfo => constructorInfo.GetParameters().All(p => p.ParameterType != typeof(ContextBase))
					).ToArray();
		}
	}
}
