/*
 * Turns a module definition into a live ExceleratorBase. It loads the assembly at the definition's
 * Path, finds a factory type, creates the factory and has it build the object with the shared
 * Autofac scope. It then runs the module's customisation items against the new object. The object
 * is stored on the definition's ExObject and reused on later calls, and it is cleared if any
 * creation step fails so the next call tries again. The integer and string overloads select a
 * definition by index into the ordered list from the definitions DAO.
 */
using Prilelia.Excelerator.Core;
using Prilelia.Excelerator.Types.Events;
using Prilelia.Excelerator.Types.Exceptions;
using log4net;
using System;
using System.Reflection;
using System.IO;
using Microsoft.VisualBasic.CompilerServices;
using Autofac;
using Autofac.Events;

namespace Prilelia.Excelerator.Shared
{
    public class AssemblyLoader : IAssemblyLoader
    {
        /// <summary>
        /// Passed to every factory's CreateExcelerator call.
        /// </summary>
        private readonly ILifetimeScope _excelAutofacScope;
        private readonly IAssemblyDefinitionsDAO _assemblyDefinitionsDAO;
        private readonly IEventPublisher _eventPublisher;
        private static readonly ILog logger = LogManager.GetLogger("Logger");
        /// <summary>
        /// Raised with the new factory instance before it builds the object, only when an object is
        /// actually being created.
        /// </summary>
        public event IAssemblyLoader.BeforeCreateFactoryEventHandler BeforeCreateFactory;
        /// <summary>
        /// Initializes a new instance of the <see cref="AssemblyLoader"/> class.
        /// </summary>
        public AssemblyLoader(IAssemblyDefinitionsDAO assemblyDefinitionsDao, ILifetimeScope excelAutofacScope,IEventPublisher eventPublisher)
        {
            _assemblyDefinitionsDAO=assemblyDefinitionsDao??throw new ArgumentNullException(nameof(assemblyDefinitionsDao));
            _excelAutofacScope = excelAutofacScope??throw new ArgumentNullException(nameof(excelAutofacScope));
            _eventPublisher = eventPublisher??throw new ArgumentNullException(nameof(eventPublisher));
        }

        /// <summary>
        /// Returns null instead of throwing. The failure is logged and, by default, published as an
        /// AppExceptionEvent that wraps the original exception.
        /// </summary>
        public ExceleratorBase CreateObjectLogException(ExceleratorModuleDef exModuleDef, bool displayException = true)
        {
            try
            {
                return CreateObject(exModuleDef);
            }

            catch (Exception ex)
            {

                string message = "Error creating the excelerator module " + exModuleDef.AssemblyName + ".  See the exception for more details";
                logger?.Error(message, ex);
                if (displayException)
                {
                    _eventPublisher.Publish(new AppExceptionEvent(new Exception(message, ex)));
                }
                return null;
            }
        }
        /// <summary>
        /// Raised after the factory has built the object, but before BrowseComponentName is set and
        /// before customisations run.
        /// </summary>
        public event IAssemblyLoader.AfterCreateObjectEventHandler AfterCreateObject;
        /// <summary>
        /// Returns the cached ExObject when there is one; otherwise it creates, configures and
        /// caches a new object.
        /// </summary>
        private ExceleratorBase CreateObject(ExceleratorModuleDef exModuleDef)
        {
            if (exModuleDef.ExObject == null)
            {
                try
                {
                    exModuleDef.ExObject = InternalCreateObject(exModuleDef.Path, exModuleDef.AssemblyType);
                      exModuleDef.ExObject.BrowseComponentName = exModuleDef.ContextMenu.ComponentName;   
                    AfterInstanceCreated(exModuleDef);
                }
                catch (Exception ex)
                {
                    // Clears the partly built object so a later call starts over.
                    exModuleDef.ExObject = null;
                    throw ex;
                }
            }
            // Logged on every call, including cache hits.
            logger.Debug("Loading assembly:" + exModuleDef.AssemblyType);
            return exModuleDef.ExObject;
        }
        private ExceleratorBase InternalCreateObject(string assemblyPath, string assemblyType)
        {
            // Load the assembly
            ExceleratorBase xbase;
  Type factoryType = null;
            try
            {
                var loadedAssembly = Assembly.LoadFrom(assemblyPath);


                // A named type is looked up by its full name, and Assembly.GetType returns null if
                // it is absent. With no name, the first type whose simple name is
                // ExceleratorFactory is used.
                if (!string.IsNullOrWhiteSpace(assemblyType))
                {
                    factoryType = loadedAssembly.GetType(assemblyType);
                }
                else
                {
                    //Find Excelerator class
                    foreach (Type t in loadedAssembly.GetTypes())
                    {
                        if (t.Name == "ExceleratorFactory")
                        {
                            factoryType = t;
                            break;
                        }
                    }
                }

            }
            catch (Exception ex)
            {
                // Load and lookup errors are rethrown as ExceleratorException with the original
                // message in the text.
                throw new ExceleratorException(string.Format("Error creating instance of assembly {0}:{1}.", assemblyPath, ex.Message));
            }


            // Reached when a named type is missing or no ExceleratorFactory type exists.
            if (factoryType == null)
            {
                throw new ExceleratorException("Error creating ExceleratorFactory class:" + assemblyType);
            }

            try
            {
                //get Activator object
                IExceleratorFactory factory = (IExceleratorFactory)Activator.CreateInstance(factoryType);

                BeforeCreateFactory?.Invoke(factory);

                //Create the ExceleratorObject object
                xbase = factory.CreateExcelerator(_excelAutofacScope);
                if (xbase == null)
                {
                    throw new ExceleratorException("Excelerator object not created");
                }
            }
            catch (Exception ex)
            {
                // This also wraps the "not created" exception thrown above, so its message appears
                // inside this one.
                throw new ExceleratorException("Error creating excelerator for factory " + factoryType.Name + ":" + ex.Message + ".", ex);
            }

            // Lies outside the try, so exceptions from handlers propagate without being wrapped.
            AfterCreateObject?.Invoke(xbase);

            return xbase;

        }




        /// <summary>
        /// Process at before instance of ext-assembly create;
        /// </summary>
        protected virtual void BeforeCreateInstance()
        {

        }

        /// <summary>
        /// Process at after instance of ext-assembly created: the module's customisation
        /// start-ups (found in the customisation plug-in folder) are initialised with it.
        /// </summary>
        protected virtual void AfterInstanceCreated(ExceleratorModuleDef exModuleDef)
        {
            // Items are initialised in list order. An exception here propagates to CreateObject,
            // which then clears ExObject.
            foreach (var customisation in exModuleDef.CustomisationItems)
            {
                customisation.Initialise(exModuleDef.ExObject);
            }
        }

        public virtual ExceleratorBase CreateObject(string idString)
        {
            // Takes the third '_'-separated segment as the index, so "a_b_3" selects GetData()[3].
            // An id with fewer than three segments throws.
            var idType = Conversions.ToInteger(idString.Split('_')[2]);
            return CreateObject(idType);
        }

        /// <summary>
        /// The zero-based index counts positions after custom ordering, with plugin-group
        /// definitions appended at the end.
        /// </summary>
        public virtual ExceleratorBase CreateObject(int group)
        {
            var modDef = _assemblyDefinitionsDAO.GetData()[group];
            return CreateObject(modDef);
        }
        public ExceleratorBase GetExceleratorBase(int group)
        {
            var modDef = _assemblyDefinitionsDAO.GetData()[group];
            return GetExceleratorBase(modDef);
        }
        /// <summary>
        /// Unlike CreateObjectLogException, creation failures propagate to the caller.
        /// </summary>
        private ExceleratorBase GetExceleratorBase(ExceleratorModuleDef exModDef)
        {
            CreateObject(exModDef);
            if (exModDef.ExObject == null)
            {
                throw new ExceleratorException("Attempt to retrieve metadata for Excelerator object that has not successfully loaded");
            }
            return exModDef.ExObject;
        }
    }
}
