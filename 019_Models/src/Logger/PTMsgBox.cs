/*
 * Shows error, warning, information and yes/no dialogs through the Visual Basic MsgBox, and
 * records each one in the application log. The public overloads fill in defaults and lead into
 * ErrorMsgImpl, WarningMsgImpl, MessageImpl or the full QuestionImpl. These resolve resource keys
 * through ApplicationModel.ResourceStrings, build the MsgBoxStyle, then either block on
 * Interaction.MsgBox or hand the box to a thread-pool thread. Answers to non-modal questions come
 * back through a WaitCallback that receives a MessageBoxResults. Errors also raise ErrorOccurred
 * and, in a debug build, show the exception trace beside the user text.
 */
namespace Models.Logger
{
    using System;
    using System.Text;
    using System.Windows.Forms;
    using System.Threading;
    using Models.Application;
    using EvtaTro.ProTrader.Model.Interfaces;

    using Microsoft.VisualBasic;

    using MessageBoxConstants = EvtaTro.ProTrader.Model.Interfaces.MessageBoxConstants;
    using LoggerConstants = EvtaTro.ProTrader.Model.Interfaces.LoggerConstants;

    public class PTMsgBox : IMessageBox
    {
        /// <summary>
        /// Set once at construction. When true, error boxes that have exception text show that text
        /// under the user message.
        /// </summary>
        private readonly bool runningDebugBuild;
        /// <summary>
        /// Raised by ErrorMsgImpl just before the box is shown, and only while the application is
        /// not exiting.
        /// </summary>
        public event EventHandler ErrorOccurred;

        #region Constructors...

        internal PTMsgBox(bool debugBuild)
        {
            this.runningDebugBuild = debugBuild;
        }

        #endregion

        #region ErrorMsg Methods...

        /// <summary>
        /// The ErrorMsg and ErrorMsgNonModal overloads only fill in defaults: an empty appended
        /// text, no exception, and the key error.technical.difficulties when only an exception is
        /// given. Each of them ends in ErrorMsgImpl, with isModal set by which family was called.
        /// </summary>
        public void ErrorMsg(string resource)
        {
            ErrorMsg(resource, string.Empty);
        }

        public void ErrorMsg(string resource, string infoToAppend)
        {
            ErrorMsg(resource, null, infoToAppend);
        }

        public void ErrorMsg(Exception ex)
        {
            ErrorMsg("error.technical.difficulties", ex);
        }

        public void ErrorMsg(string resource, Exception ex)
        {
            ErrorMsg(resource, ex, string.Empty);
        }

        public void ErrorMsg(string resource, Exception ex, string infoToAppend)
        {
            ErrorMsgImpl(resource, ex, infoToAppend, true);
        }

        public void ErrorMsgNonModal(string resource)
        {
            ErrorMsgNonModal(resource, string.Empty);
        }

        public void ErrorMsgNonModal(string resource, string infoToAppend)
        {
            ErrorMsgNonModal(resource, null, infoToAppend);
        }

        public void ErrorMsgNonModal(Exception ex)
        {
            ErrorMsgNonModal("error.technical.difficulties", ex);
        }

        public void ErrorMsgNonModal(string resource, Exception ex)
        {
            ErrorMsgNonModal(resource, ex, string.Empty);
        }

        /// <summary>
        /// Non-modal message box.
        /// </summary>
        public void ErrorMsgNonModal(string resource, Exception ex, string infoToAppend)
        {
            ErrorMsgImpl(resource, ex, infoToAppend, false);
        }

        /// <summary>
        /// Builds the user text from the resolved resource plus infoToAppend, logs the exception
        /// chain, and shows the box only while ApplicationModel.ExitMode is None. During exit the
        /// entry is still logged, without the modal tag and without the popup marker, but no event
        /// is raised and no box is shown.
        /// </summary>
        private void ErrorMsgImpl(string resource, Exception ex, string infoToAppend, bool isModal)
        {
            MsgBoxStyle style;
            style = MsgBoxStyle.Critical | MsgBoxStyle.SystemModal | MsgBoxStyle.MsgBoxSetForeground;

            string title = ApplicationModel.ResourceStrings.GetValue("title.error");

            StringBuilder sb = new StringBuilder();
            string loggedText = string.Empty;

            // A null or empty key adds no resource text, so the box then shows only infoToAppend.
            if (!string.IsNullOrEmpty(resource))
                sb.Append(ApplicationModel.ResourceStrings.GetValue(resource));

            sb.Append(infoToAppend);

            bool notExiting;
            if (ex != null)
            {
                // The exception message is recorded on the bridge trader only when the logger's
                // BridgeTrader is a CBridgeTrader; otherwise this step is skipped.
                var bridgeTrader = ApplicationModel.Logger.BridgeTrader as CBridgeTrader;
                if (bridgeTrader != null)
                {
                    bridgeTrader.RecordException(String.Empty, ex.Message, false);
                }
            }
            // With no exception, loggedText stays empty, so nothing is logged and the debug
            // wrapping below is skipped, though the box is still shown.
            this.GetExceptionMessage(ex, ref loggedText);
            notExiting = (ApplicationModel.ExitMode == ApplicationModel.ApplicationExitModes.None);

            if (!string.IsNullOrEmpty(loggedText))
            {
                string s;
                if (notExiting)
                {
                    if (isModal)
                    {
                        s = "(modal) " + loggedText;
                    }
                    else
                    {
                        s = "(non-modal) " + loggedText;
                    }
                }
                else
                {
                    s = loggedText;
                }

                // notExiting also serves as the user-visible flag, so the entry gets the popup
                // marker only when a box will follow.
                Log(MessageBoxConstants.MessageType.Error, s, notExiting);

                // For example, the user text "Order failed" becomes "[PRODUCTION SEES ERROR]:
                // 'Order failed'", then a blank line, then "[DEBUG TRACE]:" followed by the
                // exception chain.
                if (this.runningDebugBuild)
                {
                    string s1 = sb.ToString();
                    sb.Remove(0, sb.Length);

                    sb.AppendFormat("{0}{1}'{2}{3}{4}{5}",
                        "[PRODUCTION SEES ERROR]: '",
                        s1,
                        Environment.NewLine,
                        Environment.NewLine,
                        "[DEBUG TRACE]:",
                        loggedText);
                }
            }

            if (notExiting)
            {
                // Handlers run on the calling thread before the box appears; for a modal box, that
                // is also before the call blocks.
                OnErrorOccurred();

                if (isModal)
                {
                    // Blocks until the user closes the box; the answer is not used.
                    Interaction.MsgBox(sb.ToString(), style, title);
                }
                else
                {
                    this.ShowMsgBoxModeless(sb.ToString(), style, title);
                }
            }
        }

        public void LogErrorMsg(Exception ex)
        {
            LogErrorMsg(string.Empty, ex);
        }

        /// <summary>
        /// Logs the exception chain without showing a box and returns the text it built. A
        /// non-empty comment is bracketed, so "save" gives "[save] " plus the chain. With a null
        /// exception nothing is logged, and only the comment, unbracketed, is returned.
        /// </summary>
        public string LogErrorMsg(string comment, Exception ex)
        {
            string msg = string.Empty;
            GetExceptionMessage(ex, ref msg);

            if (!string.IsNullOrEmpty(msg))
            {
                if (!string.IsNullOrEmpty(comment))
                {
                    comment = "[" + comment + "] ";
                }

                this.Log(MessageBoxConstants.MessageType.Error, comment + msg, false);
            }

            return comment + msg;
        }

        #endregion

        #region WarningMsg Methods...

        public void WarningMsg(string resource)
        {
            WarningMsgImpl(resource, true);
        }

        public void WarningMsgNonModal(string resource)
        {
            WarningMsgImpl(resource, false);
        }

        /// <summary>
        /// Unlike errors, warnings are logged as user visible and shown whatever the exit mode.
        /// </summary>
        private void WarningMsgImpl(string resource, bool isModal)
        {
            string title = ApplicationModel.ResourceStrings.GetValue("title.warning");
            string message = ApplicationModel.ResourceStrings.GetValue(resource);

            MsgBoxStyle style = MsgBoxStyle.Critical | MsgBoxStyle.Question | MsgBoxStyle.SystemModal;

            var logMessage = isModal ? "(modal) " + message : "(non-modal) " + message;

            this.Log(MessageBoxConstants.MessageType.Warning, logMessage, true);

            if (isModal)
            {
                Interaction.MsgBox(message, style, title);
            }
            else
            {
                this.ShowMsgBoxModeless(message, style, title);
            }
        }

        #endregion

        #region Message Methods...

        public void Message(string resource)
        {
            MessageImpl(resource, true);
        }

        /// <summary>
        /// Title and text are shown as given, not looked up as resources. The log line joins them,
        /// so "Saved" and "Done" give "Saved - Done".
        /// </summary>
        public void Message(string title, string text)
        {
            MessageImpl(title, text, title + " - " + text, true);
        }

        public void MessageNonModal(string resource)
        {
            MessageImpl(resource, false);
        }

        public void MessageNonModal(string title, string text)
        {
            MessageImpl(title, text, title + " - " + text, false);
        }

        /// <summary>
        /// Resolves the key and shows the result under the title.information resource; the log line
        /// is the resolved text.
        /// </summary>
        private void MessageImpl(string resource, bool isModal)
        {
            string title = ApplicationModel.ResourceStrings.GetValue("title.information");
            string message = ApplicationModel.ResourceStrings.GetValue(resource);

            MessageImpl(title, message, isModal);
        }

        private void MessageImpl(string title, string text, bool isModal)
        {
            MessageImpl(title, text, text, isModal);
        }

        /// <summary>
        /// Each message is logged with a modal or non-modal tag before it is shown. Messages get no
        /// type label, so the entry reads like "(MessageBox popup) (modal) Saved".
        /// </summary>
        private void MessageImpl(string title, string text, string logMessage, bool isModal)
        {
            MsgBoxStyle style = MsgBoxStyle.Information | MsgBoxStyle.SystemModal | MsgBoxStyle.MsgBoxSetForeground;

            logMessage = isModal ? "(modal) " + logMessage : "(non-modal) " + logMessage;

            this.Log(MessageBoxConstants.MessageType.Message, logMessage, true);

            if (isModal)
            {
                Interaction.MsgBox(text, style, title);
            }
            else
            {
                this.ShowMsgBoxModeless(text, style, title);
            }
        }

        #endregion

        #region Question Methods...

        /// <summary>
        /// Question defaults noAsDefault to true, so No is preselected; the QuestionStr overloads
        /// default it to false instead.
        /// </summary>
        public bool Question(string resTitle, string resQuestion)
        {
            return this.Question(resTitle, resQuestion, true);
        }

        public bool Question(string resTitle, string resQuestion,
            bool noAsDefault)
        {
            return this.Question(resTitle, resQuestion, noAsDefault, MessageBoxConstants.MessageType.Message);
        }

        /// <summary>
        /// Returns true only when the answer is Yes.
        /// </summary>
        public bool Question(string resTitle, string resQuestion,
            bool noAsDefault, MessageBoxConstants.MessageType type)
        {
            MsgBoxResult rslt = this.QuestionImpl(resTitle, resQuestion, true, noAsDefault, type);
            return (rslt == MsgBoxResult.Yes);
        }

        /// <summary>
        /// Non-modal forms return at once. The answer reaches responseCB later, on a thread-pool
        /// thread, as a MessageBoxResults that carries extraData.
        /// </summary>
        public void QuestionNonModal(string resTitle, string resQuestion, WaitCallback responseCB, params object[] extraData)
        {
            QuestionNonModal(resTitle, resQuestion, true, responseCB, extraData);
        }

        public void QuestionNonModal(string resTitle, string resQuestion,
            bool noAsDefault, WaitCallback responseCB, params object[] extraData)
        {
            QuestionNonModal(resTitle, resQuestion, noAsDefault, MessageBoxConstants.MessageType.Message, responseCB, extraData);
        }

        public void QuestionNonModal(string resTitle, string resQuestion,
            bool noAsDefault, MessageBoxConstants.MessageType type, WaitCallback responseCB, params object[] extraData)
        {
            this.QuestionImpl(resTitle, resQuestion, true, noAsDefault, type, responseCB, extraData);
        }

        /// <summary>
        /// Passing disableCancel as a value selects the cancel-aware path: false adds a Cancel
        /// button, and in both cases DefaultButton3 is set and noAsDefault has no effect. The cast
        /// works because MsgBoxResult and DialogResult share the numeric values for Yes, No and
        /// Cancel.
        /// </summary>
        public DialogResult QuestionWithCancel(string resTitle, string resQuestion, bool disableCancel)
        {
            MsgBoxResult result = this.QuestionImpl(resTitle, resQuestion, true, disableCancel, false, MessageBoxConstants.MessageType.Message);
            return (DialogResult)result;
        }

        public void QuestionWithCancelNonModal(string resTitle, string resQuestion, bool disableCancel,
            WaitCallback responseCB, params object[] extraData)
        {
            this.QuestionImpl(resTitle, resQuestion, true, disableCancel, false,
                MessageBoxConstants.MessageType.Message, responseCB, extraData);
        }

        /// <summary>
        /// The message is shown as literal text; only the title is a resource key.
        /// </summary>
        public bool QuestionStr(string resTitle, string message)
        {
            return this.QuestionStr(resTitle, message, false);
        }

        public bool QuestionStr(string resTitle, string message,
            bool noAsDefault)
        {
            return this.QuestionStr(resTitle, message, noAsDefault, MessageBoxConstants.MessageType.Message);
        }

        public bool QuestionStr(string resTitle, string message,
            bool noAsDefault, MessageBoxConstants.MessageType type)
        {
            MsgBoxResult rslt = this.QuestionImpl(resTitle, message, false, noAsDefault, type);
            return (rslt == MsgBoxResult.Yes);
        }

        public void QuestionStrNonModal(string resTitle, string message, WaitCallback responseCB, params object[] extraData)
        {
            this.QuestionStrNonModal(resTitle, message, false, responseCB, extraData);
        }

        public void QuestionStrNonModal(string resTitle, string message,
            bool noAsDefault, WaitCallback responseCB, params object[] extraData)
        {
            this.QuestionStrNonModal(resTitle, message, noAsDefault, MessageBoxConstants.MessageType.Message, responseCB, extraData);
        }

        public void QuestionStrNonModal(string resTitle, string message,
            bool noAsDefault, MessageBoxConstants.MessageType type, WaitCallback responseCB, params object[] extraData)
        {
            this.QuestionImpl(resTitle, message, false, noAsDefault, type, responseCB, extraData);
        }

        /// <summary>
        /// These overloads pass disableCancel as null unless it is given, and responseCB as null.
        /// With no callback, the full overload shows a blocking box and returns its answer.
        /// </summary>
        private MsgBoxResult QuestionImpl(
            string resTitle, string question, bool isQuestionResource,
            bool noAsDefault, MessageBoxConstants.MessageType type)
        {
            return QuestionImpl(resTitle, question, isQuestionResource, null, noAsDefault, type);
        }

        private MsgBoxResult QuestionImpl(
            string resTitle, string question, bool isQuestionResource,
            bool? disableCancel, bool noAsDefault, MessageBoxConstants.MessageType type)
        {
            return this.QuestionImpl(resTitle, question, isQuestionResource, disableCancel, noAsDefault, type, null);
        }

        private void QuestionImpl(
            string resTitle, string question, bool isQuestionResource,
            bool noAsDefault, MessageBoxConstants.MessageType type,
            WaitCallback responseCB, params object[] extraData)
        {
            this.QuestionImpl(resTitle, question, isQuestionResource, null, noAsDefault, type, responseCB, extraData);
        }

        /// <summary>
        /// The title is always resolved, but the question only when isQuestionResource is set. The
        /// icon follows the message type, and any type other than Error, Message or Warning adds no
        /// icon.
        /// </summary>
        private MsgBoxResult QuestionImpl(
            string resTitle, string question, bool isQuestionResource,
            bool? disableCancel, bool noAsDefault, MessageBoxConstants.MessageType type,
            WaitCallback responseCB, params object[] extraData)
        {
            var style = MsgBoxStyle.SystemModal | MsgBoxStyle.MsgBoxSetForeground;
            string title = ApplicationModel.ResourceStrings.GetValue(resTitle);
            if (isQuestionResource)
            {
                question = ApplicationModel.ResourceStrings.GetValue(question);
            }

            switch (type)
            {
                case MessageBoxConstants.MessageType.Error:
                    style = style | MsgBoxStyle.Critical;
                    break;

                case MessageBoxConstants.MessageType.Message:
                    style = style | MsgBoxStyle.Question;
                    break;

                case MessageBoxConstants.MessageType.Warning:
                    style = style | MsgBoxStyle.Exclamation;
                    break;
            }

            // A null or true disableCancel gives Yes/No buttons; only false gives Yes/No/Cancel.
            if (!disableCancel.HasValue || disableCancel.Value)
            {
                style = style | MsgBoxStyle.YesNo;
            }
            else
            {
                style = style | MsgBoxStyle.YesNoCancel;
            }

            // Without disableCancel, noAsDefault makes the second button (No) the default.
            // Otherwise OkOnly, which is zero, adds nothing and leaves Yes as the default. With
            // disableCancel set, the third button is made the default, as with Cancel on a
            // Yes/No/Cancel box.
            if (!disableCancel.HasValue)
            {
                if (noAsDefault)
                {
                    style = style | MsgBoxStyle.DefaultButton2;
                }
                else
                {
                    style = style | MsgBoxStyle.OkOnly;
                }
            }
            else
            {
                style = style | MsgBoxStyle.DefaultButton3;
            }

            // With a callback, the box goes to a thread-pool thread and Ignore is returned at
            // once; the non-modal callers drop this return value.
            if (responseCB == null)
            {
                return Interaction.MsgBox(question, style, title);
            }
            else
            {
                this.ShowMsgBoxModeless(question, style, title, responseCB, extraData);
                return MsgBoxResult.Ignore;
            }
        }

        #endregion

        #region Generic Methods...

        /// <summary>
        /// The prefix is then bracketed by LogErrorMsg, so "load" becomes "[[DEBUG] load] " ahead
        /// of the chain.
        /// </summary>
        public void DebugMsg(Exception ex, string msg)
        {
            msg = "[DEBUG] " + msg;
            this.LogErrorMsg(msg, ex);
        }

        /// <summary>
        /// Recurses into InnerException first, so the innermost exception comes first; each level
        /// adds "Type, Message, StackTrace" and a newline. For example, an
        /// InvalidOperationException that wraps an IOException yields the IOException line, then
        /// the InvalidOperationException line.
        /// </summary>
        private void GetExceptionMessage(Exception ex, ref string msg)
        {
            if (ex == null)
            {
                return;
            }

            GetExceptionMessage(ex.InnerException, ref msg);

            StringBuilder sb = new StringBuilder();
            sb.AppendFormat("{0}, {1}, {2}{3}",
                            ex.GetType().Name, ex.Message, ex.StackTrace,
                            Environment.NewLine);
            msg = msg + sb.ToString();
        }

        /// <summary>
        /// Adds "(MessageBox popup) " for user-visible entries and "Error: " or "Warning: " by type
        /// (plain messages get no label), then writes at Medium level. Any exception while logging
        /// is swallowed, so a logging failure never stops the dialog.
        /// </summary>
        private void Log(MessageBoxConstants.MessageType msgType, string message, bool userVisible)
        {
            try
            {
                StringBuilder sb = new StringBuilder();
                if (userVisible)
                {
                    sb.Append("(MessageBox popup) ");
                }

                switch (msgType)
                {
                    case MessageBoxConstants.MessageType.Error:
                        sb.Append("Error: ");
                        break;

                    case MessageBoxConstants.MessageType.Warning:
                        sb.Append("Warning: ");
                        break;
                }

                sb.Append(message);
                ApplicationModel.Logger.WriteToLog(sb.ToString(), LoggerConstants.LogLevel.Medium);
            }
            catch
            {
                //Operation of PT was not affected.
            }
        }

        protected virtual void OnErrorOccurred()
        {
            // Copied to a local so that a handler removed between the null check and the call
            // cannot lead to a null invocation.
            var del = ErrorOccurred;
            if (del != null)
            {
                del(this, new EventArgs());
            }
        }

        #endregion

        #region Threading and Modeless Windows...

        /// <summary>
        /// Passes no callback and an empty extra-data array, so the box is only shown.
        /// </summary>
        private void ShowMsgBoxModeless(string prompt, MsgBoxStyle style, string title)
        {
            this.ShowMsgBoxModeless(prompt, style, title, null, new object[0]);
        }

        private void ShowMsgBoxModeless(string prompt, MsgBoxStyle style, string title,
            WaitCallback responseCB, params object[] extraData)
        {
            // The order of the state array (prompt, style, title, callback, extra data) must match
            // the indexes that SpawnMsgBox reads.
            ThreadPool.QueueUserWorkItem(this.SpawnMsgBox, new object[] { prompt, style, title, responseCB, extraData });
        }

        /// <summary>
        /// Runs on a thread-pool thread and blocks it until the user answers. The callback, if any,
        /// then runs on that same thread, not on the UI thread.
        /// </summary>
        private void SpawnMsgBox(object state)
        {
            object[] data = state as object[];

            string prompt = data[0] as string;
            MsgBoxStyle style = (MsgBoxStyle)data[1];
            string title = data[2] as string;

            var rslt = Interaction.MsgBox(prompt, style, title);

            WaitCallback responseCB = data[3] as WaitCallback;
            if (responseCB != null)
            {
                MessageBoxResults mbResults = new MessageBoxResults(rslt, (object[])data[4]);
                responseCB(mbResults);
            }
        }

        #endregion
    }
}
