/*
 * Declares the user dialog service: error, warning, plain message and yes/no question calls. Each
 * comes in a blocking form and a NonModal form. Blocking questions return the answer directly.
 * NonModal questions return nothing and instead take a WaitCallback plus params extraData, which
 * passes the response and any extra data to the caller.
 */
using System;
using System.Windows.Forms;
using System.Threading;

namespace EvtaTro.ProTrader.Model.Interfaces
{
    public interface IMessageBox
    {
        void DebugMsg(Exception ex, string msg);
		void ErrorMsg(Exception ex);
		void ErrorMsg(string resource);
		void ErrorMsg(string resource, Exception ex);
		void ErrorMsg(string resource, Exception ex, string infoToAppend);
		void ErrorMsg(string resource, string infoToAppend);
		void ErrorMsgNonModal(Exception ex);
		void ErrorMsgNonModal(string resource);
		void ErrorMsgNonModal(string resource, Exception ex);
		void ErrorMsgNonModal(string resource, Exception ex, string infoToAppend);
		void ErrorMsgNonModal(string resource, string infoToAppend);
		void LogErrorMsg(Exception ex);
		/// <summary>
		/// Unlike the void overload above, this one returns a string.
		/// </summary>
		String LogErrorMsg(String comment, Exception ex);
		void Message(String resource);
		void Message(String title, String text);
		void MessageNonModal(String resource);
		void MessageNonModal(String title, String text);
		bool Question(String resTitle, String resQuestion);
		/// <summary>
		/// noAsDefault selects whether No is the preselected answer. The overload below also lets
		/// the caller choose a MessageBoxConstants.MessageType.
		/// </summary>
		bool Question(String resTitle, String resQuestion, bool noAsDefault);
		bool Question(String resTitle, String resQuestion, bool noAsDefault, MessageBoxConstants.MessageType type);
        void QuestionNonModal(String resTitle, String resQuestion, WaitCallback responseCB, params object[] extraData);
		void QuestionNonModal(String resTitle, String resQuestion, bool noAsDefault, WaitCallback responseCB, params object[] extraData);
		void QuestionNonModal(String resTitle, String resQuestion, bool noAsDefault, MessageBoxConstants.MessageType type, WaitCallback responseCB, params object[] extraData);
		/// <summary>
		/// Mirrors the Question family, but the second argument is named message rather than
		/// resQuestion.
		/// </summary>
		bool QuestionStr(String resTitle, String message);
		bool QuestionStr(String resTitle, String message, bool noAsDefault);
		bool QuestionStr(String resTitle, String message, bool noAsDefault, MessageBoxConstants.MessageType type);
		void QuestionStrNonModal(String resTitle, String message, WaitCallback responseCB, params object[] extraData);
		void QuestionStrNonModal(String resTitle, String message, bool noAsDefault, WaitCallback responseCB, params object[] extraData);
		void QuestionStrNonModal(String resTitle, String message, bool noAsDefault, MessageBoxConstants.MessageType type, WaitCallback responseCB, params object[] extraData);
		/// <summary>
		/// Returns a Windows Forms DialogResult rather than bool, so a third outcome besides yes
		/// and no can be reported. disableCancel is passed through to the implementation.
		/// </summary>
		DialogResult QuestionWithCancel(String resTitle, String resQuestion, bool disableCancel);
		void QuestionWithCancelNonModal(String resTitle, String resQuestion, bool disableCancel, WaitCallback responseCB, params object[] extraData);
		void WarningMsg(String resource);
		void WarningMsgNonModal(String resource);
    }
}
