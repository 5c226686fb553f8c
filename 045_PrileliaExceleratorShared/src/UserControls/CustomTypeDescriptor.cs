/*
 * Wraps one object and answers every type-descriptor query for it by passing the call to
 * TypeDescriptor on that object, except property lists, which are cut down to the names in
 * PropertiesToDisplay. A consumer such as a property grid therefore lists only the chosen
 * properties. Reads and writes still reach the wrapped object, because it is reported as the owner
 * of each descriptor.
 */
using System.Collections.Generic;
using System.ComponentModel;

namespace Prilelia.Excelerator.Shared.UserControls
{
	/// <summary>
	/// Special Type Descriptor allows user to hide properties from the View.
	/// </summary>
	public class CustomTypeDescriptor : ICustomTypeDescriptor
	{
		public object BoundObject { get; set; }

		/// <summary>
		/// The object every descriptor query is answered for. It is set once in the constructor and
		/// also exposed through BoundObject.
		/// </summary>
		private object _objectToBind;

		/// <summary>
		/// Names of the properties to expose. It must be set before GetProperties is called,
		/// because that method reads it without a null check.
		/// </summary>
		[Browsable(false)]
		public List<string> PropertiesToDisplay { get; set; }

		public CustomTypeDescriptor(object objectToBind)
		{
			_objectToBind = objectToBind;
			this.BoundObject = _objectToBind;
		}

		public AttributeCollection GetAttributes()
		{
			return TypeDescriptor.GetAttributes(_objectToBind);
		}

		public string GetClassName()
		{
			return TypeDescriptor.GetClassName(_objectToBind);
		}

		public string GetComponentName()
		{
			return TypeDescriptor.GetComponentName(_objectToBind, true);
		}

		public TypeConverter GetConverter()
		{
			return TypeDescriptor.GetConverter(_objectToBind, true);
		}

		public EventDescriptor GetDefaultEvent()
		{
			return TypeDescriptor.GetDefaultEvent(_objectToBind);
		}

		public PropertyDescriptor GetDefaultProperty()
		{
			return TypeDescriptor.GetDefaultProperty(_objectToBind);
		}

		public object GetEditor(System.Type editorBaseType)
		{
			return TypeDescriptor.GetEditor(_objectToBind, editorBaseType);
		}

		public EventDescriptorCollection GetEvents()
		{
			return TypeDescriptor.GetEvents(_objectToBind);
		}

		public EventDescriptorCollection GetEvents(System.Attribute[] attributes)
		{
			return TypeDescriptor.GetEvents(_objectToBind, attributes);
		}

		/// <summary>
		/// Called to get the properties of a type.
		/// </summary>
		public PropertyDescriptorCollection GetProperties()
		{
			// Create a collection object to hold property descriptors
			PropertyDescriptorCollection pds = TypeDescriptor.GetProperties(_objectToBind);
			PropertyDescriptorCollection propsToSend = new PropertyDescriptorCollection(null);

			// Keeps a descriptor only if its exact name is listed. For example, with the list
			// ["Name"] and an object that has Name and Id, only Name is returned. Listed names
			// that the object lacks are simply absent from the result.
			foreach (PropertyDescriptor pd in pds)
			{
				if (PropertiesToDisplay.Contains(pd.Name))
				{
					propsToSend.Add(pd);
				}
			}

			return propsToSend;
		}

		/// <summary>
		/// Called to get the properties of a type.
		/// </summary>
		public PropertyDescriptorCollection GetProperties(System.Attribute[] attributes)
		{
			// Returns the same filtered set whatever attributes are passed.
			return GetProperties();
		}

		public object GetPropertyOwner(
		PropertyDescriptor pd)
		{
			// Each descriptor belongs to the wrapped object, so edits made through it land on that
			// object.
			return _objectToBind;
		}

		private static readonly log4net.ILog logger = log4net.LogManager
							.GetLogger("Logger");
	}
}
