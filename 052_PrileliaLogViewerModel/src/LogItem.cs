/*
 * Holds one log entry as a set of text fields plus a numeric item number, and defines a marker
 * attribute that tags which properties are meant for filtering. Each property only reads or writes
 * its backing field, with no checks or conversion, so any string, including null or empty, is kept
 * exactly as given. Every property except ItemNumber carries the marker.
 */
using System;

namespace Prilelia.Log.Viewer.Model
{
    /// <summary>
    /// The attribute has no members, and AttributeUsage limits it to properties, so code can find
    /// the marked properties of a type by reflection.
    /// </summary>
    [AttributeUsage(AttributeTargets.Property)]
    public class FilterPropertyAttribute : Attribute { }

    public class LogItem 
    {
        /// <summary>
        /// ItemNumber is the only non-string field and reads 0 until something sets it.
        /// </summary>
        private long _ItemNumber;
        private string _Date;
        private string _Message;
        private string _Method;
        private string _Type;
        private string _Logger;
        private string _HostName;
        private string _User;
        private string _MachineName;
        private string _Exception;
        private string _Level;
        /// <summary>
        /// LineNumber is kept as text, not a number, so if ordered as strings "10" sorts before
        /// "9".
        /// </summary>
        private string _LineNumber;
        private string _Thread;

        /// <summary>
        /// The empty constructor leaves every string field null and ItemNumber at 0.
        /// </summary>
        public LogItem()
        {

        }

        /// <summary>
        /// ItemNumber has no FilterProperty mark, so a search for marked properties leaves it out.
        /// </summary>
        public long ItemNumber
        {
            get
            {
                return _ItemNumber;
            }
            set
            {
                _ItemNumber = value;
            }
        }

        /// <summary>
        /// Date is stored as the raw string, with no parsing into a date and no format check.
        /// </summary>
        [FilterProperty]
        public string Date
        {
            get
            {
                return _Date;
            }
            set
            {
                _Date = value;
            }
        }

        [FilterProperty]
        public string Message
        {
            get
            {
                return _Message;
            }
            set
            {
                _Message = value;
            }
        }

        [FilterProperty]
        public string Method
        {
            get
            {
                return _Method;
            }
            set
            {
                _Method = value;
            }
        }

        [FilterProperty]
        public string Type
        {
            get
            {
                return _Type;
            }
            set
            {
                _Type = value;
            }
        }

        [FilterProperty]
        public string Logger
        {
            get
            {
                return _Logger;
            }
            set
            {
                _Logger = value;
            }
        }

        [FilterProperty]
        public string HostName
        {
            get
            {
                return _HostName;
            }
            set
            {
                _HostName = value;
            }
        }

        [FilterProperty]
        public string User
        {
            get
            {
                return _User;
            }
            set
            {
                _User = value;
            }
        }

        [FilterProperty]
        public string MachineName
        {
            get
            {
                return _MachineName;
            }
            set
            {
                _MachineName = value;
            }
        }

        [FilterProperty]
        public string Exception
        {
            get
            {
                return _Exception;
            }
            set
            {
                _Exception = value;
            }
        }

        [FilterProperty]
        public string Level
        {
            get
            {
                return _Level;
            }
            set
            {
                _Level = value;
            }
        }

        [FilterProperty]
        public string LineNumber
        {
            get
            {
                return _LineNumber;
            }
            set
            {
                _LineNumber = value;
            }
        }

        /// <summary>
        /// Thread is the last of the twelve marked string properties.
        /// </summary>
        [FilterProperty]
        public string Thread
        {
            get
            {
                return _Thread;
            }
            set
            {
                _Thread = value;
            }
        }



    }
}
