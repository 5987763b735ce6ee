/*
 * Immutable three-part bus message read from NetMQ frames: the sender identity, an action code and
 * the data text.
 */
using NetMQ;

namespace RalvaVik.XMQ
{
    public readonly struct Message
    {
        public static Message FromNetMQMessage(NetMQMessage multiPartMessage)
        {
            string identity = "BAD";
            string action = "BAD";
            string data = "BAD";
            // Any frame count other than three gives a message with all three fields set to "BAD",
            // whose action falls to the default case of both action switches.
            if (multiPartMessage.FrameCount == 3)
            {
                identity = multiPartMessage[0].ConvertToString();
                action = multiPartMessage[1].ConvertToString();
                data = multiPartMessage[2].ConvertToString();
            }

            return new Message(identity, action, data);
        }
        public string Identity { get; }
        public string Action { get; }
        public string Data { get; }
        public Message(string identity, string action, string data)
        {
            Identity = identity;
            Action = action;
            Data = data;
        }
    }
}
