using System.Collections.Generic;

namespace braraVio.Web.Models
{
    /// <summary>
    /// The JSON answer of the data controllers: success, data, relations, an error text and
    /// further named values (Add), all written as one object.
    /// </summary>
    public interface IAjaxQueryResult
    {
        object Data { get; set; }

        /// <summary>
        /// The error text for the user; setting one marks the answer as failed.
        /// </summary>
        string Error { get; set; }

        string ErrorReason { get; set; }

        object Relations { get; set; }

        bool Success { get; set; }

        void Add(string key, object value);
    }

    public class AjaxQueryResult : Dictionary<string, object>, IAjaxQueryResult
    {
        public AjaxQueryResult()
            : this(true)
        {
        }

        public AjaxQueryResult(bool success)
        {
            Success = success;
        }

        public object Data
        {
            get => GetValue(nameof(Data));
            set => this[nameof(Data)] = value;
        }

        public string Error
        {
            get => (string)GetValue(nameof(Error));
            set
            {
                this[nameof(Error)] = value;
                if (value != null)
                    Success = false;
            }
        }

        public string ErrorReason
        {
            get => (string)GetValue(nameof(ErrorReason));
            set => this[nameof(ErrorReason)] = value;
        }

        public object Relations
        {
            get => GetValue(nameof(Relations));
            set => this[nameof(Relations)] = value;
        }

        public bool Success
        {
            get => (bool)this[nameof(Success)];
            set => this[nameof(Success)] = value;
        }

        private object GetValue(string key) => TryGetValue(key, out var value) ? value : null;
    }
}
