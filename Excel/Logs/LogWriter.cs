/*
 * Appends timestamped text and exception details to a log file under a logs folder beside the
 * running assembly, and keeps an in-memory list of status messages that it announces through an
 * event. A static constructor fixes one file name per process, so every write goes to that file.
 * Each write opens the file in append mode and closes it again under a shared lock. Log flattens
 * an exception chain into one text block and passes it to the string overload of WriteLog.
 * UpdateStatusMessage records a StatusMessage and raises StatusChangeEvent, logging any exception
 * a handler throws.
 */
using System;
using System.Reflection;
using System.Text;
using System.Collections.Generic;
using System.IO;
using System.Data;
using Excel.Logs;

namespace Excel.Logs
{
    public static class LogWriter
    {
        /// <summary>
        /// Serialises the WriteLog overloads, which all reuse the shared static stream, buffer and
        /// line fields below.
        /// </summary>
        private static readonly Object _syncObject = new object();
        static string vsLogFileName;
        static FileStream fs;
        static byte[] bt;
        static string sLine;

        /// <summary>
        /// Names the file by the time of day, e.g. a first use at 14:05:09 gives ...\140509.log
        /// inside the date folder.
        /// </summary>
        private static string GetLogFileName()
        {
            return GetLogPath() + @"\" + DateTime.Now.ToString("HHmmss") + ".log";
        }

        #region StatusEvent

        public static event StatusChangeEventHandler StatusChangeEvent;
        public static List<StatusMessage> Messages = new List<StatusMessage>();

        public delegate void StatusChangeEventHandler(StatusChangeEventArgs e);

        #endregion StatusEvent

        /// <summary>
        /// Runs once before the type is first used, and nothing resets the name afterwards, so the
        /// file name and the date folder inside it stay fixed for the life of the process, even
        /// past midnight.
        /// </summary>
        static LogWriter()
        {
            vsLogFileName = GetLogFileName();
        }
        public static string GetLogPath()
        {
            // CodeBase is a URI string; stripping the "file:" prefixes turns it into a plain path
            // before the logs folder is appended.
            string logPath = Path.GetDirectoryName(Assembly.GetExecutingAssembly().GetName().CodeBase).Replace("file:\\", "").Replace("file:", "");
            logPath += @"\logs";
            if (!Directory.Exists(logPath))
            {
                Directory.CreateDirectory(logPath);
            }
            // Adds a per-day subfolder named dd-MM-yyyy under logs, creating it on first need.
            logPath = logPath + @"\" + DateTime.Now.ToString("dd-MM-yyyy");

            if (!Directory.Exists(logPath))
            {
                Directory.CreateDirectory(logPath);
            }
            return logPath;
        }

        public static void WriteLog(object sender, Exception ex)
        {
            // Opening, writing and closing all happen inside the lock, so concurrent callers never
            // interleave lines or leave the file open between writes.
            lock (_syncObject)
            {
                if (vsLogFileName == null)
                {
                    vsLogFileName = GetLogFileName();
                }
                fs = File.Open(vsLogFileName, FileMode.Append, FileAccess.Write);
                // Columns are separated by runs of spaces; a null sender throws here before
                // anything is written.
                sLine = DateTime.Now.ToString("dd-MM-yyyy HH:mm:ss") + "            " + sender.ToString() + "                    " + ex.Message +"         "+ ex.StackTrace + "\r\n";
                bt = Encoding.UTF8.GetBytes(sLine);
                fs.Write(bt, 0, bt.Length);
                fs.Close();
            }
        }

        /// <summary>
        /// Walks the InnerException chain, writing type, message and stack trace for each level,
        /// outermost first, then logs the whole block as one entry.
        /// </summary>
        public static void Log(Exception exception)
        {
            StringBuilder builder = new StringBuilder();

            builder.Append("Exception Type" + Environment.NewLine);
            builder.Append(exception.GetType().Name);
            builder.Append(Environment.NewLine + Environment.NewLine);

            builder.Append("Message" + Environment.NewLine);
            builder.Append(exception.Message + Environment.NewLine +
                           Environment.NewLine);

            builder.Append("Stack Trace" + Environment.NewLine);
            builder.Append(exception.StackTrace + Environment.NewLine + Environment.NewLine);


            Exception ie = exception.InnerException;
            while (ie != null)
            {
                builder.Append("Exception Type" + Environment.NewLine);
                builder.Append(ie.GetType().Name);
                builder.Append(Environment.NewLine + Environment.NewLine);

                builder.Append("Message" + Environment.NewLine);
                builder.Append(ie.Message + Environment.NewLine + Environment.NewLine);

                builder.Append("Stack Trace" + Environment.NewLine);
                builder.Append(ie.StackTrace + Environment.NewLine + Environment.NewLine);

                ie = ie.InnerException;
            }

            WriteLog(builder.ToString());
        }

        public static void WriteLog(string ex)
        {
            lock(_syncObject){
                if (vsLogFileName == null)
                {
                    vsLogFileName = GetLogFileName();
                }
                fs = File.Open(vsLogFileName, FileMode.Append, FileAccess.Write);
                // Prefixes the text with a single timestamp, so the multi-line block built by Log
                // stays together as one entry.
                sLine = DateTime.Now.ToString("dd-MM-yyyy HH:mm:ss") + "   " + ex + "\r" + "\n";
                bt = Encoding.UTF8.GetBytes(sLine);
                fs.Write(bt, 0, bt.Length);
                fs.Close();
            }
        }

        public static void WriteLog(Exception ex)
        {
            lock (_syncObject)
            {
                if (vsLogFileName == null)
                {
                    vsLogFileName = GetLogFileName();
                }
                fs = File.Open(vsLogFileName, FileMode.Append, FileAccess.Write);
                // Same layout as the sender overload, minus the sender column.
                sLine = DateTime.Now.ToString("dd-MM-yyyy HH:mm:ss") + "                    " + ex.Message + "         " + ex.StackTrace + "\r\n";
                bt = Encoding.UTF8.GetBytes(sLine);
                fs.Write(bt, 0, bt.Length);
                fs.Close();
            }
        }

        
        /// <summary>
        /// Adds every message to Messages, then notifies subscribers; the null check skips raising
        /// the event when nobody has subscribed.
        /// </summary>
        public static void UpdateStatusMessage(string sMessage)
        {
            StatusMessage cMsg = new StatusMessage(sMessage);
            try
            {
                Messages.Add(cMsg);
                if (StatusChangeEvent != null)
                {
                    StatusChangeEvent(new StatusChangeEventArgs(cMsg));
                }
            }
            catch (Exception ex)
            {
                // An exception from a handler is logged, not rethrown, so the caller carries on.
                WriteLog(ex);
            }

        }
    }

    /// <summary>
    /// Message text stamped with the local time at which it was created; neither value can change
    /// afterwards.
    /// </summary>
    public class StatusMessage
    {
        private string _sMessage;
        private DateTime _dMessageDateTime;

        public StatusMessage(string str)
        {
            _sMessage = str;
            _dMessageDateTime = System.DateTime.Now;
        }

        public string Message
        {
            get
            {
                return _sMessage;
            }
        }

        public DateTime MessageDateTime
        {
            get
            {
                return _dMessageDateTime;
            }
        }
    }

    /// <summary>
    /// Carries the StatusMessage that UpdateStatusMessage has just added to LogWriter.Messages.
    /// </summary>
    public class StatusChangeEventArgs : System.EventArgs
    {
        private StatusMessage _cMsg;

        public StatusChangeEventArgs(StatusMessage msg)
        {
            _cMsg = msg;
        }

        public StatusMessage Message
        {
            get
            {
                return _cMsg;
            }
        }
    }
}
