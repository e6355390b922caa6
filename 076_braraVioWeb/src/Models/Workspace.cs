using System;
using System.Collections.Generic;
using System.Text;
using System.Web.Script.Serialization;
using Newtonsoft.Json;

namespace braraVio.Web.Models
{
    /// <summary>
    ///     A workspace column is a container where braraVio
    ///     web applications may save their javascript
    ///     controller class.
    /// </summary>
    public class WorkspaceColumn
    {
        /// <summary>
        ///     Gets or sets the _frames.
        /// </summary>
        /// <value>The _frames.</value>
        private IEnumerable<WorkspaceFrame> _frames;

        #region Public

        /// <summary>
        ///     Gets or sets the frames.
        /// </summary>
        /// <value>The frames.</value>
        public IEnumerable<WorkspaceFrame> Frames
        {
            // The backing list is created on first read, so callers never see null here; setting
            // null resets it and the next read yields a fresh empty list.
            get { return _frames ?? (_frames = new List<WorkspaceFrame>()); }
            set { _frames = value; }
        }

        #endregion
    }

    /// <summary>
    ///     WorkspaceFrame
    /// </summary>
    public class WorkspaceFrame
    {
        #region Public

        /// <summary>
        ///     Gets or sets the name of the controller.
        /// </summary>
        /// <value>The name of the controller.</value>
        public string Controller { get; set; }

        /// <summary>
        ///     Gets or sets the name.
        /// </summary>
        /// <value>The name.</value>
        public string Name { get; set; }

        /// <summary>
        ///     Gets or sets the details.
        /// </summary>
        /// <value>The details.</value>
        public WorkspaceFrameItem DetailsFrame { get; set; }

        /// <summary>
        ///     Gets a value indicating whether this instance has details.
        /// </summary>
        /// <value><c>true</c> if this instance has details; otherwise, <c>false</c>.</value>
        public bool HasDetails
        {
            // True only when a details item is assigned; ToJson still emits the "details" key
            // either way.
            get { return DetailsFrame != null; }
        }

        /// <summary>
        ///     Gets a value indicating whether this instance has list.
        /// </summary>
        /// <value><c>true</c> if this instance has list; otherwise, <c>false</c>.</value>
        public bool HasList
        {
            get { return ListFrame != null; }
        }

        /// <summary>
        ///     Gets or sets the list.
        /// </summary>
        /// <value>The list.</value>
        public WorkspaceFrameItem ListFrame { get; set; }

        /// <summary>
        ///     Convert the workspace frame to a JSON string
        /// </summary>
        /// <returns>string</returns>
        public string ToJson()
        {
            #region serialize to JSON
            // Keys are lower-case to match the client-side names; a null details or list frame is
            // still written, as a null value, so the key is always present.
            var data = new Dictionary<string, object>
            {
                { "controller", Controller }, 
                { "name", Name }, 
                { "details", DetailsFrame }, 
                { "list", ListFrame }
            };

            // JavaScriptSerializer writes into the builder and serializes Model by its runtime
            // type, so the typed Model on the generic subclasses does not change the output.
            var json = new StringBuilder();
            var serializer = new JavaScriptSerializer ();
            serializer.Serialize(data, json);

            return json.ToString();
            #endregion
        }

        #endregion
    }

    /// <summary>
    ///     WorkspaceFrameItem
    /// </summary>
    public class WorkspaceFrameItem
    {
        #region Public

        /// <summary>
        ///     Gets or sets the name.
        /// </summary>
        /// <value>The name.</value>
        public string Name { get; set; }

        /// <summary>
        ///     Gets or sets the model.
        /// </summary>
        /// <value>The model.</value>
        public object Model { get; set; }

        #endregion
    }

    /// <summary>
    ///     WorkspaceForm
    /// </summary>
    /// <typeparam name="T"></typeparam>
    public class WorkspaceForm<T> : WorkspaceFrameItem
    {
        #region Public

        /// <summary>
        ///     Gets or sets the model.
        /// </summary>
        /// <value>The model.</value>
        public new T Model
        {
            // The cast throws InvalidCastException if the base Model holds another type; a null
            // base Model yields null for reference types but throws for a value type T.
            get { return (T) base.Model; }
            set { base.Model = value; }
        }

        #endregion
    }

    /// <summary>
    ///     WorkspaceList
    /// </summary>
    /// <typeparam name="T"></typeparam>
    public class WorkspaceList<T> : WorkspaceFrameItem
    {
        #region Public

        /// <summary>
        ///     Gets or sets the model.
        /// </summary>
        /// <value>The model.</value>
        public new T Model
        {
            get { return (T) base.Model; }
            set { base.Model = value; }
        }

        #endregion
    }

    /// <summary>
    ///     WorkspaceFrameItem
    /// </summary>
    /// <typeparam name="T"></typeparam>
    public class WorkspaceFrameItem<T> : WorkspaceFrameItem
    {
        #region Public

        /// <summary>
        ///     Gets or sets the model.
        /// </summary>
        /// <value>The model.</value>
        public new T Model
        {
            get { return (T) base.Model; }
            set { base.Model = value; }
        }

        #endregion
    }
}
