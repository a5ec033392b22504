/*
 * Event data for a message request: the text and caption given to the constructor are kept in
 * readonly fields and returned unchanged by get-only properties, with null passed through as is.
 */
using System;

namespace EvtaTro.Tools.Common.UI.Data
{
    public class ShowMessageEventArgs : EventArgs
    {
        #region Constructors

        public ShowMessageEventArgs(string message, string caption)
        {
            m_Message = message;
            m_Caption = caption;
        }

        #endregion

        #region Fields

        private readonly string m_Message;
        private readonly string m_Caption;

        #endregion

        #region Properties

        public string Message
        {
            get
            {
                return m_Message;
            }
        }

        public string Caption
        {
            get
            {
                return m_Caption;
            }
        }

        #endregion
    }
}
