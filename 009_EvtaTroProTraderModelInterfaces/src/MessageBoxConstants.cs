/*
 * Holds the MessageType enum, in which Error, Warning and Message alias errorMsg, warningMsg and
 * message.
 */
namespace EvtaTro.ProTrader.Model.Interfaces
{
    public class MessageBoxConstants
    {
        public enum MessageType { errorMsg, warningMsg, message, Error = errorMsg, Warning = warningMsg, Message = message };
        public MessageBoxConstants() { }
    }
}
