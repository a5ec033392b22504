/*
 * Wraps an ElsymLogger ThreadLogger behind ILogger and writes logs under the user's application
 * data folder, in <application>\Logs. Callers pass the model's own log levels, and each one is
 * translated to an ElsymLogger level before the write. The ThreadLogger is held in a static field,
 * so every instance shares it and each new instance replaces it; DisposeLogger releases it.
 * CleanLogFiles prunes old files from the same directory, and the BridgeTrader property lets the
 * same logger be attached to a bridge trader.
 */
namespace Models.Logger
{
    using System;
    using System.Collections.Generic;
    using System.Collections;
    using System.IO;
    using ElsymLogger;
    using Models.Application;
    using BridgeTraderInterfaces;
    using EvtaTro.ProTrader.Model.Interfaces;
    using LoggerConstants = EvtaTro.ProTrader.Model.Interfaces.LoggerConstants;

    public class MultiThreadLogger : ILogger
    {
        /// <summary>
        /// Static: the constructor sets it and DisposeLogger clears it. WriteToLog,
        /// WriteStackedEntry and CleanLogFiles need it to be non-null.
        /// </summary>
        static ThreadLogger elsymThreadLogger;

        #region Members...

        IBridgeTrader m_bt;

        string logDirectoryPath;

        #endregion

        #region Constructors...

        internal MultiThreadLogger(string applicationName)
        {
            // For example, application name X gives <ApplicationData>\X\Logs\, keeping the
            // trailing separator.
            this.logDirectoryPath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
                                    + "\\" + applicationName + "\\Logs\\";

            elsymThreadLogger = new ThreadLogger(applicationName + "-Log");
            elsymThreadLogger.LogPath = this.logDirectoryPath;
            elsymThreadLogger.PathStampFormat = @"\\";

            elsymThreadLogger.BufferBytes = 80;
            elsymThreadLogger.LogLevel = ElsymLogger.LogLevel.Normal;
        }

        #endregion

        #region Private Methods...

        /// <summary>
        /// Fatal maps to SilentErrorsOnly, Verbose to MaximumLogging and Medium to Normal; any
        /// other value maps to NoLogging.
        /// </summary>
        private ElsymLogger.LogLevel GetElsymLoggerLogLevel(LoggerConstants.LogLevel logLevel)
        {
            switch (logLevel)
            {
                case LoggerConstants.LogLevel.Fatal:
                    return ElsymLogger.LogLevel.SilentErrorsOnly;

                case LoggerConstants.LogLevel.Verbose:
                    return ElsymLogger.LogLevel.MaximumLogging;

                case LoggerConstants.LogLevel.Medium:
                    return ElsymLogger.LogLevel.Normal;

                default:
                    return ElsymLogger.LogLevel.NoLogging;
            }
        }

        #endregion

        #region ILogger Interface Implementation Methods...

        public IBridgeTrader BridgeTrader
        {
            get
            {
                return m_bt;
            }
            set
            {
                this.m_bt = value;
            }
        }

        /// <summary>
        /// Hands the shared ThreadLogger to the bridge trader. BridgeTrader must already hold a
        /// CBridgeTrader, or the cast throws.
        /// </summary>
        public void LinkLoggerWithBTL()
        {
            ((CBridgeTrader)m_bt).Logger = elsymThreadLogger;
        }

        public string LogDirectoryPath
        {
            get { return this.logDirectoryPath; }
        }

        public void WriteToLog(string message, LoggerConstants.LogLevel logLevel)
        {
            elsymThreadLogger.SetState(message, this.GetElsymLoggerLogLevel(logLevel));
        }

        public void WriteStackedEntry(string message, LoggerConstants.LogLevel logLevel)
        {
            elsymThreadLogger.WriteStackedEntry(message, this.GetElsymLoggerLogLevel(logLevel));
        }

        /// <summary>
        /// Deletes log files whose name starts with the logger's prefix and whose last write is
        /// more than 10 whole days ago, then logs a summary at Medium level. An error on one file
        /// is logged and the loop goes on; any other error ends the cleanup and is logged through
        /// AppMsgBox.
        /// </summary>
        public void CleanLogFiles()
        {
            try
            {
                DirectoryInfo di = new DirectoryInfo(elsymThreadLogger.LogPath);
                FileInfo[] fi = di.GetFiles(elsymThreadLogger.LogNamePrefix + "*");

                int filesCountInitial = fi.Length;
                int filesCountDeleted = 0;
                double filesSizeInitial = 0;
                double filesSizeDeleted = 0;

                // Sorted oldest first by last write time, so deletions and their error messages
                // follow file age.
                Array.Sort(fi, new CompareFileInfoByWriteTime());

                foreach (FileInfo fiTmp in fi)
                {
                    // TimeSpan.Days counts whole days only: a file written 10 days and 23 hours
                    // ago gives 10 and is kept.
                    long days = DateTime.Now.Subtract(fiTmp.LastWriteTime).Days;
                    filesSizeInitial += fiTmp.Length;

                    if (days > 10)
                    {
                        try
                        {
                            fiTmp.Delete();
                            filesCountDeleted++;
                            filesSizeDeleted += fiTmp.Length;
                        }
                        catch (Exception ex)
                        {
                            ApplicationModel.AppMsgBox.LogErrorMsg("Error deleting file", ex);
                        }
                    }
                }

                // The byte totals become KB; for example, 2560 bytes prints as 2.50 KB.
                filesSizeDeleted /= 1024;
                filesSizeInitial /= 1024;

                this.WriteToLog("Cleaned up " +
                    filesCountDeleted + " of " +
                    filesCountInitial + " log files [" +
                    filesSizeDeleted.ToString("#0.00") + " KB of " +
                    filesSizeInitial.ToString("#0.00") + " KB]",
                    LoggerConstants.LogLevel.Medium);
            }
            catch (Exception ex)
            {
                ApplicationModel.AppMsgBox.LogErrorMsg("Error cleaning log files", ex);
            }
        }

        /// <summary>
        /// After this the static logger is null, so the write methods must not be called until a
        /// new MultiThreadLogger is constructed.
        /// </summary>
        public void DisposeLogger()
        {
            elsymThreadLogger.Dispose();
            elsymThreadLogger = null;
        }

        #endregion
    }

    public class CompareFileInfoByWriteTime : System.Collections.Generic.IComparer<FileInfo>
    {
        /// <summary>
        /// Orders files by LastWriteTime, oldest first. Equal times compare as 0, and Array.Sort is
        /// not stable, so such files may end up in either order.
        /// </summary>
        public int Compare(FileInfo file1, FileInfo file2)
        {
            return System.DateTime.Compare(file1.LastWriteTime, file2.LastWriteTime);
        }
    }
}
