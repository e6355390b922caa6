/*
 * Holds the outcome of a controller action: a success flag, a data payload, errors, a message, a
 * title and an extra Ralations object. Each constructor fills a different subset of these.
 */
using System.Collections.Generic;
using braraVio.OrgDataFacade.Public.ComponentModel;

namespace braraVio.Web.ComponentModel
{
    public class ControllerResult
    {
        public object Data { get; set; }

        public IEnumerable<IDataOperationError> Errors { get; set; }

        /// <summary>
        /// Stays false unless a constructor takes a bool or a data object; the message-only and
        /// title constructors leave it false.
        /// </summary>
        public bool IsSuccess { get; set; } = false;

        public string Message { get; set; }

        public object Ralations { get; set; }

        public string Title { get; set; }

        public ControllerResult()
        {
        }

        public ControllerResult(bool isSuccess)
        {
            IsSuccess = isSuccess;
        }

        public ControllerResult(string message)
        {
            Message = message;
        }

        public ControllerResult(string title, string message)
        {
            Title = title;
            Message = message;
        }

        /// <summary>
        /// A string argument binds to the message-only constructor instead, because string is the
        /// closer match. So new ControllerResult("x") leaves IsSuccess false and Data null.
        /// </summary>
        public ControllerResult(object data)
        {
            IsSuccess = true;
            Data = data;
        }

        public ControllerResult(bool isSuccess, string message)
        {
            IsSuccess = isSuccess;
            Message = message;
        }

        /// <summary>
        /// Here a string second argument becomes the message while the first becomes data, and
        /// success is forced true.
        /// </summary>
        public ControllerResult(object data, string message)
        {
            Data = data;
            IsSuccess = true;
            Message = message;
        }

        public ControllerResult(bool isSuccess, string title, string message)
        {
            IsSuccess = isSuccess;
            Message = message;
            Title = title;
        }
    }
}
