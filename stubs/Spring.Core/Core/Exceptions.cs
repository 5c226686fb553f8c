// Stand-in for Spring.NET (Spring.Core): the exception types of Spring.Core and Spring.Objects
// that the program throws or catches.
using System;

namespace Spring.Core
{
    /// <summary>Thrown when a method is invoked in a state or with arguments it can't work with.</summary>
    [Serializable]
    public partial class MethodInvocationException : ApplicationException
    {
        public MethodInvocationException() { }
        public MethodInvocationException(string message) : base(message) { }
        public MethodInvocationException(string message, Exception rootCause) : base(message, rootCause) { }
    }
}

namespace Spring.Objects
{
    /// <summary>Base of the object factory's own errors.</summary>
    [Serializable]
    public partial class ObjectsException : ApplicationException
    {
        public ObjectsException() { }
        public ObjectsException(string message) : base(message) { }
        public ObjectsException(string message, Exception rootCause) : base(message, rootCause) { }
    }
}

namespace Spring.Objects.Factory
{
    [Serializable]
    public partial class ObjectCreationException : Spring.Objects.ObjectsException
    {
        public ObjectCreationException(string message) : base(message) { }
        public ObjectCreationException(string message, Exception rootCause) : base(message, rootCause) { }
    }

    [Serializable]
    public partial class NoSuchObjectDefinitionException : Spring.Objects.ObjectsException
    {
        public NoSuchObjectDefinitionException(string name)
            : base("No object named '" + name + "' is defined.") { ObjectName = name; }
        public NoSuchObjectDefinitionException(Type type, string message)
            : base("No unique object of type [" + type + "] is defined: " + message) { ObjectType = type; }
        public string ObjectName { get; }
        public Type ObjectType { get; }
    }

    [Serializable]
    public partial class ObjectDefinitionStoreException : Spring.Objects.ObjectsException
    {
        public ObjectDefinitionStoreException(string message) : base(message) { }
        public ObjectDefinitionStoreException(string message, Exception rootCause) : base(message, rootCause) { }
    }
}
