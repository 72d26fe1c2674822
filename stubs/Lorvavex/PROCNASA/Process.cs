// Stand-in for the maker's framework: progress feedback to the host process, background callbacks, the event log,
// and the response a process-server client gets back.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Threading;

namespace LORVAVEX.PROCNASA.BusinessLayer
{
    public class CLS_AssemblyManager
    {
        public class FeedBackInfo
        {
            public string Caption { get; set; }
            public string Description { get; set; }
        }

        /// <summary>Hands each message to whoever listens (the host process).</summary>
        public class FeedBack
        {
            public event Action<FeedBackInfo> FeedBackSent;

            public void SendFeedBack(FeedBackInfo info) =>
                FeedBackSent?.Invoke(new FeedBackInfo { Caption = info.Caption, Description = info.Description });
        }
    }

    public static class CLS_EventLog
    {
        /// <summary>Appends a timestamped line to Log_yyyyMMdd.txt in the folder.</summary>
        public static void AppendToLogFile(string message, string folder)
        {
            Directory.CreateDirectory(folder);
            File.AppendAllText(Path.Combine(folder, $"Log_{DateTime.Now:yyyyMMdd}.txt"), $"{DateTime.Now:yyyy-MM-dd HH:mm:ss} {message}{Environment.NewLine}");
        }
    }
}

namespace LORVAVEX.PROCNASA.Classes
{
    public class CLS_ServerZeroClient
    {
        public class Response
        {
            public bool OK { get; set; }
            public string Description { get; set; }
        }
    }
}

namespace LORVAVEX.PROCNASA.BackgroundTask
{
    public class CLS_BackgroundResponseInfo
    {
        /// <summary>The step: MESSAGE, MESSAGEMEM, SHOWPROGRESS, PROGRESSEXPORT, SHOWRESULTS, HIDEPROGRESS, ERROR, CANCELLED, FINISHED, FINALLY...</summary>
        public string StepCustom { get; set; }
        public string StrValue { get; set; }
        public string MssgGral { get; set; }
        public string MssgDet { get; set; }
        public List<DictionaryEntry> DictionaryList { get; set; }
        public DataTable TableValue { get; set; }
        public string MssgError { get; set; }
    }

    /// <summary>Runs work on a thread of its own and hands its steps to whoever listens (a screen).</summary>
    public class CLS_BackgroundCallBack
    {
        public event Action<CLS_BackgroundResponseInfo> BackgroundEvent;

        public bool CancellationPending { get; set; }

        public void FireEvent(CLS_BackgroundResponseInfo info) => BackgroundEvent?.Invoke(info);

        public void RunMethod(Thread thread)
        {
            thread.IsBackground = true;
            thread.Start();
        }
    }
}
