using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Reflection.Emit;
using System.Xml.Linq;
using Prilelia.Excelerator.Core;
using Xunit;

namespace Prilelia.Tests.ExceleratorShared
{
    // The loader calls a menu item's method by its name on the module's class (CallByName): every
    // menu item of the definitions the programs install (Sage 200 in build/app, IxleVo and
    // Enterprise in build/ixlevo) names a public method of the class its factory makes. The class
    // is read from the factory's bindings (Autofac) or its object definitions (Spring), made by neither.
    public class ModuleDefinitionTests
    {
        private const BindingFlags Declared = BindingFlags.NonPublic | BindingFlags.Public | BindingFlags.Instance;

        [Fact]
        public void EveryMenuItem_NamesAPublicMethodOfItsModule()
        {
            var root = AppDomain.CurrentDomain.BaseDirectory;
            while (!File.Exists(Path.Combine(root, "Prilelia.slnx"))) root = Path.GetDirectoryName(root.TrimEnd(Path.DirectorySeparatorChar));
            var missing = new List<string>();
            var read = 0;
            foreach (var folder in new[] { Path.Combine(root, "build", "app"), Path.Combine(root, "build", "ixlevo") })
                foreach (var file in Directory.GetFiles(folder, "*.AddinDef.xml"))
                {
                    var definition = XDocument.Load(file).Root;
                    string Value(string name) => definition.Elements().First(e => e.Name.LocalName == name).Value;
                    var factory = Activator.CreateInstance(Assembly.LoadFrom(Path.Combine(folder, Value("AssemblyName"))).GetType(Value("AssemblyType"), true));
                    var module = ModuleClass(factory, folder);
                    foreach (var method in definition.Descendants().Where(e => e.Name.LocalName == "MethodName").Select(e => e.Value))
                        if (module.GetMethod(method, BindingFlags.Public | BindingFlags.Instance, null, Type.EmptyTypes, null) == null)
                            missing.Add(Path.GetFileName(file) + ": " + module.Name + "." + method);
                    read++;
                }
            Assert.Empty(missing);
            Assert.True(read > 40, read + " definitions read");
        }

        private static readonly Dictionary<short, OpCode> OpCodesByValue = typeof(OpCodes).GetFields().Select(f => (OpCode)f.GetValue(null)).ToDictionary(o => o.Value);

        // The methods that a method's code calls, makes or points to, in their order; those whose
        // types Mono can't load (049's browses, whose base names a WPF window) are passed over.
        private static IEnumerable<(OpCode code, MethodBase method)> Calls(MethodBase caller)
        {
            var il = caller.GetMethodBody().GetILAsByteArray();
            for (var i = 0; i < il.Length;)
            {
                var code = il[i] == 0xFE ? OpCodesByValue[(short)(0xFE00 | il[i + 1])] : OpCodesByValue[il[i]];
                i += code.Size;
                MethodBase method = null;
                if (code.OperandType == OperandType.InlineMethod)
                    try { method = caller.Module.ResolveMethod(BitConverter.ToInt32(il, i), caller.DeclaringType.GetGenericArguments(), null); }
                    catch (Exception) { }
                if (method != null) yield return (code, method);
                i += code.OperandType == OperandType.InlineNone ? 0
                    : code.OperandType == OperandType.ShortInlineBrTarget || code.OperandType == OperandType.ShortInlineI || code.OperandType == OperandType.ShortInlineVar ? 1
                    : code.OperandType == OperandType.InlineVar ? 2
                    : code.OperandType == OperandType.InlineI8 || code.OperandType == OperandType.InlineR ? 8
                    : code.OperandType == OperandType.InlineSwitch ? 4 + 4 * BitConverter.ToInt32(il, i) : 4;
            }
        }

        // By the base types only: Mono can't lay out some module classes (their fields are browses).
        private static bool Derives(Type type, Type from) => type != null && (type == from || Derives(type.BaseType, from));

        // The bindings are read from their code, not run: under Mono, running them loads those
        // browses, which stops or aborts the process. Their Load is followed into base and inner
        // modules in order; each Register of an Excelerator class (or of ExceleratorBase, made by
        // the function handed to it) registers the module's class, and the last one is resolved.
        private static void Registered(MethodBase load, List<Type> modules)
        {
            MethodBase function = null;
            foreach (var (code, called) in Calls(load))
            {
                try
                {
                    var registered = called.IsGenericMethod && called.Name.StartsWith("Register") ? ((MethodInfo)called).GetGenericArguments()[0] : null;
                    var made = called.IsConstructor ? called.DeclaringType : registered;
                    if (code == OpCodes.Ldftn)
                        function = called;
                    else if (called.Name == "Load" && Derives(called.DeclaringType, typeof(Autofac.Module)))
                        Registered(called, modules);
                    else if (Derives(made, typeof(Autofac.Module)))
                        Registered(made.GetMethod("Load", Declared), modules);
                    else if (registered == typeof(ExceleratorBase))
                        modules.Add(Calls(function).First(c => c.method.IsConstructor && Derives(c.method.DeclaringType, typeof(ExceleratorBase))).method.DeclaringType);
                    else if (Derives(registered, typeof(ExceleratorBase)))
                        modules.Add(registered);
                }
                catch (TypeLoadException)
                {
                }
            }
        }

        private static Type ModuleClass(object factory, string folder)
        {
            if (factory.GetType().GetProperty("ObjectConfiguration", Declared).GetValue(factory) is Autofac.Module bindings)
            {
                var modules = new List<Type>();
                Registered(bindings.GetType().GetMethod("Load", Declared), modules);
                return modules.Last();
            }
            // assembly://<assembly>/<namespace>/<file>, whose object "Excelerator" is the module.
            var path = ((string)factory.GetType().GetProperty("AssemblyPath", Declared).GetValue(factory)).Substring("assembly://".Length).Split('/');
            var resources = AppDomain.CurrentDomain.GetAssemblies().First(a => a.GetName().Name == path[0]);
            using (var stream = resources.GetManifestResourceStream(path[1] + "." + path[2]))
            {
                var type = XDocument.Load(stream).Descendants().First(e => e.Name.LocalName == "object" && (string)e.Attribute("id") == "Excelerator").Attribute("type").Value.Split(',');
                return Assembly.LoadFrom(Path.Combine(folder, type[1].Trim() + ".dll")).GetType(type[0].Trim(), true);
            }
        }
    }
}
