/*
 * Resolves message IDs to text from .NET resource sets. The one-key indexer searches the Resources
 * types, then the ResourcesAsStrings entries, and returns the first non-null string or throws
 * InvalidOperationException. The two-key indexer then formats that text with string.Format.
 */
using System;
using System.Collections.Generic;
using System.Reflection;
using System.Resources;
using System.Text;
using Prilelia.API.Types;

namespace Prilelia.API.Common
{
	public class MessageSource : IMessageSource
	{
		public MessageSource() { }
		public MessageSource(List<Type> msgResources)
		{
			this.Resources = msgResources;
		}
		public List<Type> Resources { get; set; }

		public List<string> ResourcesAsStrings { get; set; }
		public string this[string name]
		{
			get
			{
				if (this.Resources != null)
				{
					foreach (Type type in this.Resources)
					{
						// A non-null empty string stops the search here, and the formatting
						// indexer then rejects it.
						ResourceManager resourceManager = new ResourceManager(type);
						if (resourceManager != null && resourceManager.GetString(name) != null)
							return resourceManager.GetString(name);
					}
				}

				if (ResourcesAsStrings != null)
				{
					var value = GetValueFromResourceString(name);
					if (!string.IsNullOrWhiteSpace(value))
						return value;
				}

				throw new InvalidOperationException("Couldn't find description for MessageId '" + name + "'");
			}
		}

		public string this[string name, params object[] arguments]
		{
			get
			{
				// Example: "{0} is required" with "Qty" gives "Qty is required"; too few arguments
				// raise FormatException to the caller.
				string format = this[name];
				if (!string.IsNullOrWhiteSpace(format))
					return string.Format(format, arguments);
				throw new InvalidOperationException("Couldn't find description for MessageId '" + name + "'");
			}
		}

		private string GetValueFromResourceString(string name)
		{
			foreach (var resource in ResourcesAsStrings)
			{
				string className;
				ResourceManager resourceManager;
				var s = resource.Split(',');
				// An entry with exactly one comma is read as class name and assembly name; any
				// other entry goes to Type.GetType.
				if (s.Length == 2)
				{
					className = s[0];
					var assemblyName = s[1];
					resourceManager = new ResourceManager(className.Trim(), Assembly.Load(assemblyName.Trim()));
				}
				else
				{
					Type type = Type.GetType(resource);
					resourceManager = new ResourceManager(type);
				}

				if (resourceManager != null && resourceManager.GetString(name) != null)
					return resourceManager.GetString(name);
			}

			return null;
		}
	}
}
