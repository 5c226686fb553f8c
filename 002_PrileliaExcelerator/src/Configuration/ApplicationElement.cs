/*
 * Holds one configuration entry, made of a required key plus a value, description, value type and
 * scope. It is stored in the ConfigurationElement property bag, so it can be read from and written
 * to a .config file, and it is also marked as a data contract. Every setter writes through the
 * base indexer and then raises PropertyChanged with the property name, so bound UI sees the new
 * value. The serialization and change-tracking overrides only pass through to the base class.
 */
using System;
using System.Xml;
using System.Runtime.Serialization;
using System.Configuration;
using System.ComponentModel;
using Microsoft.VisualBasic.CompilerServices;
using Prilelia.Excelerator.Types.Configuration;

namespace Prilelia.Excelerator.Configuration
{
    /// <summary>
    /// Represents ApplicationElement
    /// </summary>
    [DataContract]
    public class ApplicationElement : ConfigurationElement, INotifyPropertyChanged
    {
        public ApplicationElement()
            : base()
        {
        }

        /// <summary>
        /// Gets or sets the Key
        /// </summary>
        /// <returns>The Key.</returns>
        [ConfigurationProperty("Key", IsRequired = true, IsKey = true)]
        [DataMember()]
        public string Key
        {
            // IsKey marks this attribute as the element's identity within a configuration
            // collection, and IsRequired makes loading fail when the attribute is absent from the
            // file.
            get
            {

                return Conversions.ToString(this["Key"]);
            }
            set
            {
                // The event fires on every assignment, including one that stores the same value,
                // and only after the value is in the bag, so a handler reading Key sees the new
                // text.
                this["Key"] = value;
                RaisePropertyEvent("Key");
            }
        }
        /// <summary>
        /// Gets or sets the KeyValue
        /// </summary>
        /// <returns>The KeyValue.</returns>
        [ConfigurationProperty("KeyValue", DefaultValue = "")]
        [DataMember()]
        public string KeyValue
        {
            get
            {
                return Conversions.ToString(this["KeyValue"]);
            }
            set
            {
                this["KeyValue"] = value;
                RaisePropertyEvent("KeyValue");
            }
        }
        /// <summary>
        /// Gets or sets the Description
        /// </summary>
        /// <returns>The Description.</returns>
        [ConfigurationProperty("Description", DefaultValue = "")]
        [DataMember()]
        public string Description
        {
            get
            {
                return Conversions.ToString(this["Description"]);
            }
            set
            {
                this["Description"] = value;
                RaisePropertyEvent("Description");
            }
        }

        /// <summary>
        /// Gets or sets the ValueType
        /// </summary>
        /// <returns>The ValueType.</returns>
        [ConfigurationProperty("ValueType", DefaultValue = OptionValueType.UserText)]
        [DataMember()]
        public OptionValueType ValueType
        {
            get
            {

                // The bag holds the boxed enum, which is converted to an int and cast back, so the
                // result carries the same numeric value as the stored member.
                return (OptionValueType)Conversions.ToInteger(this["ValueType"]);
            }
            set
            {
                this["ValueType"] = value;
                RaisePropertyEvent("ValueType");
            }
        }

        [ConfigurationProperty("Scope")]
        [DataMember()]
        public OptionScopeEnum Scope
        {
            get
            {
                // Unlike ValueType, Scope declares no DefaultValue on its attribute.
                return (OptionScopeEnum)Conversions.ToInteger(this["Scope"]);
            }
            set
            {
                this["Scope"] = value;
                RaisePropertyEvent("Scope");
            }
        }

        public event PropertyChangedEventHandler PropertyChanged;
        private void RaisePropertyEvent(string propertyName)
        {
            // Raising is skipped when no handler is attached, so setters do no extra work before
            // any binding exists.
            if ((PropertyChanged != null))
            {
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }

        /// <summary>
        /// Delegates unchanged to ConfigurationElement, so reading, writing and change tracking
        /// behave exactly as in the base class.
        /// </summary>
        protected override void DeserializeElement(XmlReader reader, bool serializeCollectionKey)
        {
            base.DeserializeElement(reader, serializeCollectionKey);
        }

        protected override bool SerializeElement(XmlWriter writer, bool serializeCollectionKey)
        {
            return base.SerializeElement(writer, serializeCollectionKey);
        }

        protected override bool IsModified()
        {
            return base.IsModified();
        }
    }
}
