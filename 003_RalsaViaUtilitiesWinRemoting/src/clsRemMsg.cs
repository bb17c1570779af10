/*
 * Defines the serializable message sent across processes: a type code plus an optional string,
 * integer, port, object and a clsWebProc status snapshot.
 */
using System;

namespace RalsaVia.Utilities.WinRemoting
{
    [Serializable]
    public class clsRemMsg
    {
        public enum eMsgType
        {
            Any,              
            TestMsgBox,
            Shutdown,
            Success,
            Failure,
            Exception,
            GetDetails,
            
            Start,
            Stop,
            Restart,
            Show,
            Mute,
            UnMute,
            Mute1Hour,
            Search,
            Number
        }

        public clsWebProc clsProcData = null;

        /// <summary>
        /// Number is the default, so a message whose type was never set reports Number.
        /// </summary>
        public eMsgType eMsg = eMsgType.Number;

        public String strValue = "";

        /// <summary>
        /// Here and in clsWebProc, -1 marks an integer field that was never filled.
        /// </summary>
        public int intValue = -1;

        public int intRemPort = -1;

        /// <summary>
        /// Whatever is stored here must itself be serializable for the message to be serialized.
        /// </summary>
        public Object obj = null;
    }

    [Serializable]

    public class clsWebProc
    {
        public String strName = "";
        public int intNoThrRunning = -1;
        public int intFilesFrSt = -1;
        public int intFilesFrStFail = -1;
        public int intFilesFrTd = -1;
        public int intFilesFrTdFail = -1;
        public int intFilesWaiting = -1;
        public String strActualSrc = "";
        public String strActualDest = "";
        public bool booIsRunning = false;
        public String strLastChecked = "";
        public String strLogFile = "";
        public string strUpdateReport = "";
        public string strFailureReport = "";
    }
}
