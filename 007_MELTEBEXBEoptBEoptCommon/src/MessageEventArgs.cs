/*
 * Event data that carries a text message; a null message is stored as an empty string.
 */
using System;

namespace MELTEBEX.BEopt.BEoptCommon
{
    public class MessageEventArgs : System.EventArgs
    {
        public string Message { get; set; }

        public MessageEventArgs(string sMessage)
        {
            Message = sMessage == null ? string.Empty : sMessage;
        }
    }
}
