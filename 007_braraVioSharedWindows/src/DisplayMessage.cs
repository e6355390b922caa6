/*
 * Display copy of an incoming message. The constructor copies the text, id, precedence, retain
 * flag and sender, then stamps the local time and a fresh Guid. It also exposes a command that
 * raises ReleaseMessage.
 */
using System;
using System.Runtime.InteropServices;
using System.Windows.Input;
using braraVio.Common.Contracts.Messaging;
using braraVio.Common.Windows.Input;

namespace braraVio.Shared.Windows
{
    public class DisplayMessage: IMessage
    {
        public event EventHandler<DisplayMessageEventArgs> ReleaseMessage;

        #region Properties and Indexers

        #region Created ...

        public DateTime Created { get; set; }

        #endregion Created ...

        #region Id ...

        /// <summary>
        /// A new Guid is made for each instance, so two copies of the same source message still
        /// have different Ids.
        /// </summary>
        public Guid Id { get; }

        #endregion Id ...

        #region MessageText ...

        public string MessageText { get; }

        #endregion MessageText ...

        #region MessageId ...

        public int MessageId { get; }

        #endregion MessageId ...

        #region Precedence ...

        public MessagePrecedence Precedence { get; }

        #endregion Precedence ...

        #region RetainMessage ...

        public bool RetainMessage
        {get;set;}

        #endregion RetainMessage ...

        #region Sender ...

        public object Sender { get; }

        #endregion Sender ...

        #region MessageReleased ...

        public ICommand MessageReleased { get; }

        #endregion MessageReleased ...

        #endregion Properties and Indexers

        public DisplayMessage(IMessage message)
        {
            MessageReleased = new RelayCommand(Execute_MessageReleased);
            // Records the local time the copy was made, not the time of the source message;
            // MessageViewer compares it against DateTime.Now to age the message out.
            Created = DateTime.Now;
            Id = Guid.NewGuid();
            MessageText = message.MessageText;
            MessageId = message.MessageId;
            Precedence = message.Precedence;
            RetainMessage = message.RetainMessage;
            Sender = message.Sender;
        }

        private void Execute_MessageReleased(object o)
        {
            // The event's Message is the command parameter, not this instance. Parameters that are
            // not an IMessage, including null, are ignored without raising the event.
            if (!(o is IMessage message))
                return;

            ReleaseMessage?.Invoke(this, new DisplayMessageEventArgs { Message = message });
        }
    }
}
