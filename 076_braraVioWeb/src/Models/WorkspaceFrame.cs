/*
 * Describes a workspace layout. Columns hold frames, and each frame names a controller and an
 * optional list item and details item. A frame can serialize itself to JSON with
 * JavaScriptSerializer.
 */
namespace braraVio.Web.Models {
    using System.Collections.Generic;
    using System.Text;
    using System.Web.Script.Serialization;
    public class WorkspaceColumn {
        private IEnumerable<WorkspaceFrame> _frames;

        public IEnumerable<WorkspaceFrame> Frames {
            // Reading the property never returns null. Assigning null makes the next read create a
            // new empty list.
            get => _frames ?? (_frames = new List<WorkspaceFrame>());
            set => _frames = value;
        }
    }
    public class WorkspaceFrame {
        public string Controller {
            get; set;
        }
        public string Name {
            get; set;
        }
        public WorkspaceFrameItem DetailsFrame {
            get; set;
        }
        public bool HasDetails => DetailsFrame != null;

        public bool HasList => ListFrame != null;

        public WorkspaceFrameItem ListFrame {
            get; set;
        }

        /// <summary>
        /// The keys are fixed lower-case names. A missing details or list item is written as null,
        /// and a present one is serialized with its Name and Model.
        /// </summary>
        public string ToJson() {
            var l_Data = new Dictionary<string, object> {
                {"controller", Controller},
                {"name", Name},
                {"details", DetailsFrame},
                {"list", ListFrame}
            };
            var l_StringBuilder = new StringBuilder();
            var l_Serializer = new JavaScriptSerializer();
            l_Serializer.Serialize(l_Data, l_StringBuilder);
            return l_StringBuilder.ToString();
        }
    }
}
