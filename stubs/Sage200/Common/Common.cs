// Stand-in for the Sage 200 SDK (not the real SDK): Sage.Common - base business objects, view
// collections, helpers and small shared types.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using Sage.ObjectStore;

namespace Sage.Common.Collections
{
    public partial class NamedObject
    {
        public string Name { get; set; }
    }
}

namespace Sage.Common.DataAccess
{
    /// <summary>The base of the SDK's business objects.</summary>
    public partial class BusinessObject : PersistentObject
    {
    }

    /// <summary>The base of the business objects that are saved.</summary>
    public partial class PersistableBusinessObject : BusinessObject
    {
    }

    /// <summary>The base of the SDK's read-only views.</summary>
    public partial class View : PersistableBusinessObject
    {
    }

    /// <summary>The base of the SDK's collections.</summary>
    public partial class ViewCollection : PersistentObjectCollection
    {
    }

    /// <summary>A warning an accounting object raises while it works.</summary>
    public partial class WarningArgs : EventArgs
    {
        public WarningArgs(Exception warning) { ExceptionFailureIndicator = new ExceptionFailureIndicator { FailureException = warning }; }
        public ExceptionFailureIndicator ExceptionFailureIndicator { get; }
        public bool Ignore { get; set; }
    }

    public partial class ExceptionFailureIndicator
    {
        public Exception FailureException { get; set; }
    }

    public delegate void WarningEventHandler(object sender, WarningArgs args);
}

namespace Sage.Common
{
    /// <summary>The date and time the accounting objects use.</summary>
    public static partial class Clock
    {
        public static DateTime Now => DateTime.Now;
        public static DateTime Today => DateTime.Today;
    }
}

namespace Sage.Common.Helper
{
    public static partial class EnumHelper
    {
        /// <summary>An enumeration value as text, its words split ("OnHold" is "On Hold").</summary>
        public static string EnumToText(object value)
        {
            if (value == null) return string.Empty;
            var name = value.ToString();
            foreach (var prefix in new[] { "EnumDocumentStatus", "Enum" })
                if (name.StartsWith(prefix) && name.Length > prefix.Length) { name = name.Substring(prefix.Length); break; }
            return System.Text.RegularExpressions.Regex.Replace(name, "(?<=[a-z])(?=[A-Z])", " ");
        }

        /// <summary>The description an enumeration value carries, or its text.</summary>
        public static string GetDescription(object value)
        {
            var member = value?.GetType().GetField(value.ToString());
            var d = (DescriptionAttribute)member?.GetCustomAttributes(typeof(DescriptionAttribute), false).FirstOrDefault();
            return d?.Description ?? EnumToText(value);
        }
    }

    public static partial class NumberHelper
    {
        public static decimal Round(decimal value, int decimals) => Math.Round(value, decimals, MidpointRounding.AwayFromZero);
        public static double Round(double value, int decimals) => Math.Round(value, decimals, MidpointRounding.AwayFromZero);
    }
}

namespace Sage.Common.EnumerableOperations
{
    /// <summary>Runs a function over every object of a collection's query, page by page.</summary>
    public partial class LargeDataSetEnumerableOperation
    {
        public delegate object Fn(object item);

        private readonly PersistentObjectCollection _collection;
        private readonly Fn _fn;

        private LargeDataSetEnumerableOperation(PersistentObjectCollection collection, Fn fn)
        {
            _collection = collection;
            _fn = fn;
        }

        /// <summary>Stops the operation after the current object.</summary>
        public bool Cancel { get; set; }

        public static LargeDataSetEnumerableOperation Op(PersistentObjectCollection collection, Filter keyFilter, PersistentObjectCollectionPager.KeyFn keyFn, int pageSize, Fn fn) =>
            new LargeDataSetEnumerableOperation(collection, fn);

        public void Evaluate()
        {
            _collection.Find();
            foreach (var item in _collection)
            {
                _fn(item);
                if (Cancel) break;
            }
        }
    }
}

namespace Sage.Common.ProgrammingByContract
{
    [Serializable]
    public partial class PreconditionException : Exception
    {
        public PreconditionException() { }
        public PreconditionException(string message) : base(message) { }
    }
}

namespace Sage.ObjectStore
{
    /// <summary>Reads a large collection a page at a time.</summary>
    public partial class PersistentObjectCollectionPager
    {
        public delegate object KeyFn(object item);
    }

    /// <summary>The progress of the current long task.</summary>
    public partial class ProgressData
    {
        public static PersistentSYSProgressData Data { get; } = new PersistentSYSProgressData();

        public string Description { get; set; }
        public bool IsFinished { get; set; }
        public Sage.Accounting.ProgressStatusEnum CurrentStatus { get; set; }
        protected Exception Error;

        public Exception GetException() => Error;
    }

    public partial class PersistentSYSProgressData : ProgressData
    {
        public bool IsInErrorState { get; private set; }

        public void SetExceptionDataAndErrorState(Exception ex)
        {
            Error = ex;
            IsInErrorState = true;
            CurrentStatus = Sage.Accounting.ProgressStatusEnum.Error;
        }
    }

    public partial interface IObjectWithAsyncResult
    {
        object Result { get; set; }
    }

    /// <summary>The connection to the company database.</summary>
    public partial class Connection
    {
    }

    /// <summary>Calls server objects; the stand-in runs them in this process.</summary>
    public partial class ClientPortal
    {
        public static ClientPortal Portal { get; } = new ClientPortal();

        /// <summary>Calls a public method of the object with the arguments.</summary>
        public object CallMethod(object target, string methodName, object[] args)
        {
            args = args ?? new object[0];
            var method = target.GetType().GetMethods().FirstOrDefault(m => m.Name == methodName && m.GetParameters().Length == args.Length)
                ?? throw new MissingMethodException(target.GetType().Name, methodName);
            try { return method.Invoke(target, args); }
            catch (System.Reflection.TargetInvocationException ex) when (ex.InnerException != null) { throw ex.InnerException; }
        }
    }

    [Serializable]
    public partial class InvalidObjectException : Exception
    {
        public InvalidObjectException() { }
        public InvalidObjectException(string message) : base(message) { }
    }

    [Serializable]
    public partial class ReferentialIntegrityException : Exception
    {
        public ReferentialIntegrityException() { }
        public ReferentialIntegrityException(string message) : base(message) { }
    }

    [Serializable]
    public partial class ObjectNotFoundException : Exception
    {
        public ObjectNotFoundException() { }
        public ObjectNotFoundException(string message) : base(message) { }
    }
}
