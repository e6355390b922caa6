/*
 * A frame item pairs a name with an untyped model. The generic subclasses hide Model behind a
 * typed property that reads and writes the same stored object.
 */
using System.CodeDom.Compiler;
using System.ComponentModel.DataAnnotations;
using System.ServiceModel;
using braraVio.OrgDataFacade.Public;
using braraVio.OrgDataFacade.Public.Model;
using braraVio.OrgDataFacade.Public.Model.Validation;
using Autofac;
using Autofac.Integration.Wcf;
using log4net;
using braraVio.Web.Models;
using braraVio.Web.Public;
using Newtonsoft.Json;

namespace braraVio.Web.Models {
    using System.ComponentModel.DataAnnotations;
    using System.ServiceModel;
    using Autofac;
    using Autofac.Integration.Wcf;
    using log4net;
    using braraVio.OrgDataFacade.Public;
    using braraVio.OrgDataFacade.Public.Model;
    using braraVio.OrgDataFacade.Public.Model.Validation;
    using braraVio.Web.Public;
    public class WorkspaceFrameItem {
        public string Name { get; set; }

        public object Model { get; set; }
    }
    public class WorkspaceForm<T> :
        WorkspaceFrameItem {
        /// <summary>
        /// The new property hides the base one, so reading Model through a WorkspaceFrameItem
        /// reference gives an object. Reading it here casts the stored object to T and throws
        /// InvalidCastException when that object is of another type.
        /// </summary>
        public new T Model {
            get => (T)base.Model;
            set => base.Model = value;
        }
    }
    public class WorkspaceList<T> :
        WorkspaceFrameItem {
        public new T Model {
            get => (T)base.Model;
            set => base.Model = value;
        }
    }
    public class WorkspaceFrameItem<T> :
        WorkspaceFrameItem {
        public new T Model {
            get => (T)base.Model;
            set => base.Model = value;
        }
    }
}
