/*
 * A configuration collection of ApplicationElement items keyed by their Key property, with typed
 * add, remove, clear and lookup by index or key. A lookup by a missing key returns null, and
 * Contains relies on that to test presence.
 */
namespace Prilelia.Excelerator.Configuration
{
    using System.Configuration;

    public class ApplicationKeys : ConfigurationElementCollection
    {
        protected override ConfigurationElement CreateNewElement()
        {
            return new ApplicationElement();
        }

        protected override object GetElementKey(ConfigurationElement element)
        {
            return ((ApplicationElement)element).Key;
        }

        public bool Contains(string key)
        {
            return this.BaseGet(key) != null;
        }

        public void Add(ApplicationElement applicationElement)
        {
            base.BaseAdd(applicationElement);
        }

        /// <summary>
        /// Calls that reach this overload replace an element whose key is already present instead
        /// of throwing; Add above calls the base method directly and so bypasses this override.
        /// </summary>
        protected override void BaseAdd(ConfigurationElement element)
        {
            base.BaseAdd(element, false);
        }

        public void Remove(ApplicationElement applicationElement)
        {
            // Removes only when this exact element instance is in the collection, and then removes
            // it by its key.
            if (base.BaseIndexOf(applicationElement) >= 0)
                BaseRemove(applicationElement.Key);
        }

        public void RemoveAt(int index)
        {
            this.BaseRemoveAt(index);
        }

        public void Remove(string name)
        {
            this.BaseRemove(name);
        }

        public void Clear()
        {
            BaseClear();
        }

        public ApplicationElement this[int index]
        {
            get
            {
                return (ApplicationElement)BaseGet(index);
            }
            set
            {
                // The element at that index is removed first, so the new one takes its place
                // instead of being inserted before it.
                if (BaseGet(index) != null)
                {
                    this.BaseRemoveAt(index);
                }
                this.BaseAdd(index, value);
            }
        }

        public new ApplicationElement this[string key]
        {
            get { return (ApplicationElement)this.BaseGet(key); }
        }
    }
}
