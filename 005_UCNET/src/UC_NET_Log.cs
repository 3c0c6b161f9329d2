/*
 * Collects timestamped log entries for a run and writes them out as a single UTF-8 text file. A
 * caller creates a LogMessage when an action begins, marks it with one of the SetResult methods or
 * Complete when it ends, and passes it to Add. Start resets the entry list and the run's begin and
 * end times, and Stop marks the end. Save builds the whole report in memory: a header with the
 * version, start time and the variables dump, then one line per entry, a finish line, and warning
 * and error counts. SaveText writes that text and reports failure as a false return instead of
 * throwing.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.IO;

namespace UC_NET
{
    class UC_NET_Log
    {
        /// <summary>
        /// One logged action. Result, ResultText and ExceptionText start empty and stay empty until
        /// a SetResult method fills them, and ToString relies on that to leave out their parts.
        /// </summary>
        public class LogMessage
        {
            public LogMessage(string basePath, string action, string text)
            {
                this.MessageTime = DateTime.Now;
                // The end time starts equal to the start time, so ToString prints a second
                // timestamp only after SetResult or Complete moves it forward.
                this.MessageEndTime = this.MessageTime;
                this.BasePath = basePath;
                this.Action = action;
                this.Text = text;
                this.ExceptionText = "";
                this.Result = "";
                this.ResultText = "";
            }

            public void SetResultSUCCSEEDED()
            {
                this.MessageEndTime = DateTime.Now;
                this.Result = Properties.Resources.String_LOG_OK;
            }

            public void SetResultSUCCSEEDED(string msg)
            {
                this.MessageEndTime = DateTime.Now;
                this.Result = Properties.Resources.String_LOG_OK;
                this.ResultText = msg;
            }

            public void SetResultWARNING(string exMsg)
            {
                this.MessageEndTime = DateTime.Now;
                this.Result = Properties.Resources.String_LOG_WARNING;
                this.ExceptionText = exMsg;
            }

            public void Complete()
            {
                this.MessageEndTime = DateTime.Now;
            }

            public void SetResultERROR(string exMsg)
            {
                this.MessageEndTime = DateTime.Now;
                this.Result = Properties.Resources.String_LOG_ERROR;
                this.ExceptionText = exMsg;
            }

            /// <summary>
            /// Marks an error without moving MessageEndTime, so unless something else has set it,
            /// the entry prints with a single timestamp.
            /// </summary>
            public void SetResultERROR_NoTime(string exMsg)
            {
                this.Result = Properties.Resources.String_LOG_ERROR;
                this.ExceptionText = exMsg;
            }

            public DateTime MessageTime { get; set; }
            public DateTime MessageEndTime { get; set; }
            public string BasePath { get; set; }
            public string Action { get; set; }
            public string Text { get; set; }
            public string Result { get; set; }
            public string ResultText { get; set; }
            public string ExceptionText { get; set; }

            /// <summary>
            /// Builds the full line as [start][end][BasePath][Action][Result]Text, followed by the
            /// result and exception parts when they are non-empty. Only the time of day is printed,
            /// so Save adds the date in its own start and finish lines.
            /// </summary>
            public override string ToString()
            {
                string s = "[";
                s += MessageTime.ToLongTimeString() + "]";
                if (MessageEndTime != MessageTime)
                {
                    s += "[" + MessageEndTime.ToLongTimeString() + "]";
                }

                s += "[" + BasePath + "][" + Action + "]";
                if (Result.Length > 0)
                {
                    s += "[" + Result + "]";
                }
                s += Text;

                if (ResultText.Length > 0)
                {
                    s += Properties.Resources.String_LOG_RESULT + ResultText;
                }
 
                if (ExceptionText.Length > 0)
                {
                    s += Properties.Resources.String_LOG_EXCEPTION + ExceptionText;
                }

                return s;
            }

            /// <summary>
            /// Same layout as ToString but without the BasePath and Action brackets.
            /// </summary>
            public string ToStringShort()
            {
                string s = "[" + MessageTime.ToLongTimeString() + "]";
                if (MessageEndTime != MessageTime)
                {
                    s += "[" + MessageEndTime.ToLongTimeString() + "]";
                }
                if (Result.Length > 0)
                {
                    s += "[" + Result + "]";
                }
                s += Text;

                if (ResultText.Length > 0)
                {
                    s += Properties.Resources.String_LOG_RESULT + ResultText;
                }

                if (ExceptionText.Length > 0)
                {
                    s += Properties.Resources.String_LOG_EXCEPTION + ExceptionText;
                }

                return s;
            }
        }

        /// <summary>
        /// Entries are kept in the order Add was called, and Save writes them in that order.
        /// </summary>
        private List<LogMessage> log_ = new List<LogMessage>();
        private DateTime begin_ = DateTime.Now;
        private DateTime end_ = DateTime.Now;

        /// <summary>
        /// Drops the entries but keeps begin_ and end_, unlike Start.
        /// </summary>
        public void Clear()
        {
            log_ = new List<LogMessage>();
        }

        public void Start()
        {
            log_ = new List<LogMessage>();
            begin_ = DateTime.Now;
            end_ = DateTime.Now;
        }

        public void Stop()
        {
            end_ = DateTime.Now;
        }

        public void Add(LogMessage msg)
        {
            log_.Add(msg);
        }

        public bool Save(string fileName)
        {
            // If Stop was not called after Start, end_ still holds Start's time, so the end time
            // is taken now and the finished line does not repeat the start time.
            if (end_ <= begin_)
            {
                Stop();
            }

            string log = "UC_NET Log\r\n";
            log += string.Format("UC_NET v{1}\r\n", Properties.Resources.String_APP_NAME, Util.AppVersion());
            log += "[" + begin_.ToShortDateString() + ", " + begin_.ToLongTimeString() + "] " + Properties.Resources.String_LOG_STARTED + "\r\n";
            log += Variables.GetAllVariables();
            log += "\r\n";

            int errors = 0;
            int warnings = 0;
            foreach (LogMessage item in log_)
            {
                log += item.ToString();
                log += "\r\n";

                // The counts depend on Result holding exactly the resource text set by
                // SetResultWARNING or SetResultERROR. Success entries and entries with no result
                // count as neither.
                if (item.Result == Properties.Resources.String_LOG_WARNING)
                {
                    warnings++;
                }
                else if (item.Result == Properties.Resources.String_LOG_ERROR)
                {
                    errors++;
                }
            }

            log += "[" + end_.ToShortDateString() + ", " + end_.ToLongTimeString() + "] " + Properties.Resources.String_LOG_FINISHED2;
            log += "\r\n";

            log += string.Format(Properties.Resources.String_MoreItem_Warnings, warnings.ToString());
            log += "\r\n";
            log += string.Format(Properties.Resources.String_MoreItem_Errors, errors.ToString());
            log += "\r\n";

            return SaveText(log, fileName);
        }

        /// <summary>
        /// Overwrites any existing file. Any exception from opening or writing is swallowed and
        /// shows up only as a false return.
        /// </summary>
        public bool SaveText(string text, string fileName)
        {
            bool bRV = false;

            try
            {
                using (StreamWriter sw = new StreamWriter(fileName, false, System.Text.Encoding.UTF8))
                {
                    sw.Write(text);
                    sw.Flush();
                    bRV = true;
                }
            }
            catch (Exception)
            {
            }
            return bRV;
        }
    }
}
