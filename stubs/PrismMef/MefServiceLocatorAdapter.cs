// Stand-in for Prism's Prism.Mef.MefServiceLocatorAdapter: a CommonServiceLocator whose instances
// are the exports of a MEF composition container (by contract type, or by type and name).
using System;
using System.Collections.Generic;
using System.ComponentModel.Composition;
using System.ComponentModel.Composition.Hosting;
using System.Linq;
using Microsoft.Practices.ServiceLocation;

namespace Prism.Mef
{
    public class MefServiceLocatorAdapter : ServiceLocatorImplBase
    {
        private readonly CompositionContainer _container;

        public MefServiceLocatorAdapter(CompositionContainer compositionContainer)
        {
            _container = compositionContainer;
        }

        protected override object DoGetInstance(Type serviceType, string key)
        {
            var contract = string.IsNullOrEmpty(key) ? AttributedModelServices.GetContractName(serviceType) : key;
            var exports = _container.GetExportedValues<object>(contract).ToList();
            if (exports.Count == 0) throw new ActivationException("No export for " + contract + ".");
            return exports.First();
        }

        protected override IEnumerable<object> DoGetAllInstances(Type serviceType)
            => _container.GetExportedValues<object>(AttributedModelServices.GetContractName(serviceType));
    }
}
