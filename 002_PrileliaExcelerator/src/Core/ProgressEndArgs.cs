/*
 * Event data holding one message string, set at construction and changeable afterward through
 * Message.
 */
using System;

namespace Prilelia.Excelerator.Core
{
    public class ProgressEndArgs : EventArgs
    {
        private string _message;

        public string Message { get => this._message; set => this._message = value; }

        public ProgressEndArgs(string message)
        {
            this._message = message;
        }
    }
}
