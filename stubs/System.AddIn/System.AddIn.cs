// Stand-in for .NET Framework's System.AddIn (and System.AddIn.Contract), which neither Mono nor any
// served package has. It holds only the members this program calls. AddInStore really scans a
// pipeline folder and activates an add-in through its adapters, in the caller's AppDomain.
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.IO;
using System.Linq;
using System.Reflection;

namespace System.AddIn.Contract
{
    public interface IContract
    {
    }
}

namespace System.AddIn.Pipeline
{
    using System.AddIn.Contract;

    public class ContractBase : IContract
    {
    }

    /// <summary>Keeps a contract alive for as long as the adapter holding this handle lives.</summary>
    public class ContractHandle
    {
        private readonly IContract _contract;

        /// <summary>
        /// Only stores the reference, whereas the .NET Framework's handle acquires a lifetime token
        /// from the contract and revokes it when disposed.
        /// </summary>
        public ContractHandle(IContract contract)
        {
            _contract = contract;
        }
    }

    [AttributeUsage(AttributeTargets.Class | AttributeTargets.Interface)]
    public sealed class AddInBaseAttribute : Attribute
    {
    }

    [AttributeUsage(AttributeTargets.Interface)]
    public sealed class AddInContractAttribute : Attribute
    {
    }

    [AttributeUsage(AttributeTargets.Class)]
    public sealed class AddInAdapterAttribute : Attribute
    {
    }

    [AttributeUsage(AttributeTargets.Class)]
    public sealed class HostAdapterAttribute : Attribute
    {
    }
}

namespace System.AddIn
{
    [AttributeUsage(AttributeTargets.Class)]
    public sealed class AddInAttribute : Attribute
    {
        public AddInAttribute(string name)
        {
        }
    }
}

namespace System.AddIn.Hosting
{
    using System.AddIn.Contract;
    using System.AddIn.Pipeline;

    public enum AddInSecurityLevel
    {
        FullTrust
    }

    /// <summary>One add-in whose pipeline chain is whole: add-in, add-in adapter, host adapter.</summary>
    public sealed class AddInToken
    {
        private readonly Type _addIn;
        private readonly ConstructorInfo _addInAdapter;
        private readonly ConstructorInfo _hostAdapter;

        internal AddInToken(Type addIn, ConstructorInfo addInAdapter, ConstructorInfo hostAdapter)
        {
            _addIn = addIn;
            _addInAdapter = addInAdapter;
            _hostAdapter = hostAdapter;
        }

        internal Type HostAdapter
        {
            get { return _hostAdapter.DeclaringType; }
        }

        /// <summary>
        /// The level is ignored, and the add-in and both adapters are built by direct constructor
        /// calls in the caller's AppDomain. The .NET Framework's Activate with a security level
        /// instead starts the add-in in a new application domain with that trust.
        /// </summary>
        public T Activate<T>(AddInSecurityLevel level)
        {
            object addIn = Activator.CreateInstance(_addIn);
            object contract = _addInAdapter.Invoke(new[] { addIn });
            return (T)_hostAdapter.Invoke(new[] { contract });
        }
    }

    public static class AddInStore
    {
        private static readonly Dictionary<string, List<AddInToken>> Store = new Dictionary<string, List<AddInToken>>();
        private static readonly List<string> Folders = new List<string>();

        static AddInStore()
        {
            AppDomain.CurrentDomain.AssemblyResolve += Resolve;
        }

        /// <summary>Scans the pipeline folder and records each add-in whose chain is whole.</summary>
        public static void Update(string pipelineRootFolderPath)
        {
            string root = Path.GetFullPath(pipelineRootFolderPath);
            if (!Directory.Exists(root))
                throw new DirectoryNotFoundException(root);

            Type[] views = Load(root, "AddInViews").Where(t => t.IsDefined(typeof(AddInBaseAttribute), false)).ToArray();
            Type[] contracts = Load(root, "Contracts").Where(t => t.IsInterface && t.IsDefined(typeof(AddInContractAttribute), false)).ToArray();
            Type[] addInAdapters = Load(root, "AddInSideAdapters").Where(t => t.IsDefined(typeof(AddInAdapterAttribute), false)).ToArray();
            Type[] hostAdapters = Load(root, "HostSideAdapters").Where(t => t.IsDefined(typeof(HostAdapterAttribute), false)).ToArray();
            Type[] addIns = Directory.Exists(Path.Combine(root, "AddIns"))
                ? Directory.GetDirectories(Path.Combine(root, "AddIns")).SelectMany(d => Load(d, ""))
                    .Where(t => !t.IsAbstract && t.IsDefined(typeof(AddInAttribute), false)).ToArray()
                : new Type[0];

            List<AddInToken> tokens = new List<AddInToken>();
            foreach (Type addIn in addIns)
                foreach (Type view in views.Where(v => v.IsAssignableFrom(addIn)))
                    foreach (Type contract in contracts)
                        foreach (ConstructorInfo addInAdapter in Constructors(addInAdapters, view).Where(c => contract.IsAssignableFrom(c.DeclaringType)))
                            foreach (ConstructorInfo hostAdapter in Constructors(hostAdapters, contract))
                                tokens.Add(new AddInToken(addIn, addInAdapter, hostAdapter));
            Store[root] = tokens;
        }

        /// <summary>The recorded add-ins of the folder whose host adapter is the given host view.</summary>
        public static Collection<AddInToken> FindAddIns(Type hostViewOfAddIn, string pipelineRootFolderPath)
        {
            List<AddInToken> tokens;
            Store.TryGetValue(Path.GetFullPath(pipelineRootFolderPath), out tokens);
            return new Collection<AddInToken>((tokens ?? new List<AddInToken>()).Where(t => hostViewOfAddIn.IsAssignableFrom(t.HostAdapter)).ToList());
        }

        private static IEnumerable<ConstructorInfo> Constructors(IEnumerable<Type> types, Type parameter)
        {
            return types.Select(t => t.GetConstructor(new[] { parameter })).Where(c => c != null);
        }

        /// <summary>Loads each assembly of a segment folder and gives its types.</summary>
        private static IEnumerable<Type> Load(string root, string segment)
        {
            string folder = Path.Combine(root, segment);
            if (!Directory.Exists(folder))
                return new Type[0];
            if (!Folders.Contains(folder))
                Folders.Add(folder);
            return Directory.GetFiles(folder, "*.dll").SelectMany(f => Assembly.LoadFrom(f).GetTypes()).ToArray();
        }

        /// <summary>Resolves a pipeline assembly from the segment folders, so that each is loaded once.</summary>
        private static Assembly Resolve(object sender, ResolveEventArgs args)
        {
            string name = new AssemblyName(args.Name).Name;
            Assembly loaded = AppDomain.CurrentDomain.GetAssemblies().FirstOrDefault(a => a.GetName().Name == name);
            if (loaded != null)
                return loaded;
            foreach (string folder in Folders)
            {
                string file = Path.Combine(folder, name + ".dll");
                if (File.Exists(file))
                    return Assembly.LoadFrom(file);
            }
            return null;
        }
    }
}
