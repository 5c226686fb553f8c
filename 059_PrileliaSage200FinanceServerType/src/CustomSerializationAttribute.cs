using System;

namespace Prilelia.Sage200.Finance.Server.Types
{
    /// <summary>
    /// Marks a property that is carried outside the data contract, under its own name or the one
    /// given.
    /// </summary>
    [AttributeUsage(AttributeTargets.Property)]
    public class CustomSerializationAttribute : Attribute
    {
        public CustomSerializationAttribute()
        {
        }

        public CustomSerializationAttribute(string name)
        {
            Name = name;
        }

        public string Name { get; private set; }
    }
}
