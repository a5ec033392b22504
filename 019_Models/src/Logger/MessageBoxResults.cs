/*
 * Carries a message box answer, plus the caller's extra data, back to a non-modal response
 * callback.
 */
using Microsoft.VisualBasic;

namespace Models.Logger
{
    public class MessageBoxResults
    {
        public readonly object[] ExtraData;
        public readonly MsgBoxResult Result;

        internal MessageBoxResults(MsgBoxResult result, object[] extraData)
        {
            Result = result;
            ExtraData = extraData;
        }
    }
}
