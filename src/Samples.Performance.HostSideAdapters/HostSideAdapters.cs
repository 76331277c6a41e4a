/*
 * Converts between the host's view types and the contract types that cross the add-in boundary, in
 * both directions. Contract-to-view adapters wrap a contract and implement the view interface by
 * forwarding each call, converting every argument from view to contract and every result back.
 * View-to-contract adapters do the reverse on top of ContractBase. Static helper classes pick or
 * build the converter for each type: interfaces get wrapper objects, NumberStruct values are
 * rebuilt from their Value, enums are cast, and arrays are converted element by element. When one
 * of these wrappers comes back through the helpers, it is unwrapped instead of getting a second
 * layer.
 */
using System;
using System.AddIn.Hosting;
using System.AddIn.Pipeline;
using System.Runtime.Remoting;

using Samples.Performance.Contracts;
namespace Samples.Performance.HostSideAdapters
{
    /// <summary>
    /// Each direction builds a new object of the other type from Value alone, instead of wrapping
    /// the input.
    /// </summary>
    public class NumberStructHostAdapter
    {
        public static Samples.Performance.NumberStruct ContractToViewAdapter(Samples.Performance.Contracts.NumberStructContract contract)
        {
            return new Samples.Performance.NumberStruct(contract.Value);
        }

        public static Samples.Performance.Contracts.NumberStructContract ViewToContractAdapter(Samples.Performance.NumberStruct view)
        {
            return new Samples.Performance.Contracts.NumberStructContract(view.Value);
        }
    }

    /// <summary>
    /// Presents an INumberContract to host code as an INumber. Number is read through the contract
    /// on every access and is not cached.
    /// </summary>
    public class INumberContractToViewHostAdapter : Samples.Performance.INumber
    {
        private Samples.Performance.Contracts.INumberContract _contract;
        private ContractHandle _handle;

        public INumberContractToViewHostAdapter(Samples.Performance.Contracts.INumberContract contract)
        {
            _contract = contract;
            // ContractHandle acquires a lifetime token on the contract. Holding it in a field ties
            // that token to this adapter, so the contract is not released while the view is still
            // in use.
            _handle = new ContractHandle(contract);
        }
        #region INumber Members

        public int Number
        {
            get { return _contract.Number; }
        }
        /// <summary>
        /// Lets INumberHostAdapter.ViewToContractAdapter unwrap this adapter back to the contract
        /// it wraps, so passing the view back out does not add a second layer.
        /// </summary>
        internal Samples.Performance.Contracts.INumberContract GetSourceContract()
        {
            return _contract;
        }
        #endregion
    }

    /// <summary>
    /// The HostAdapter attribute marks this as the host-side pipeline segment that turns an
    /// activated IAddInContract into the IAddIn view the host receives. The handle keeps the
    /// contract alive, as in the INumber adapter.
    /// </summary>
    [HostAdapter]
    public class IAddInContractToViewHostAdapter : Samples.Performance.IAddIn
    {
        private Samples.Performance.Contracts.IAddInContract _contract;
        private ContractHandle _handle;

        public IAddInContractToViewHostAdapter(Samples.Performance.Contracts.IAddInContract contract)
        {
            _contract = contract;
            _handle = new ContractHandle(contract);
        }
        #region IAddIn Members

        public void DoStuff()
        {
            _contract.DoStuff();
        }

        public void DoStuff(int i)
        {
            _contract.DoStuff(i);
        }

        public int GetInt()
        {
            return _contract.GetInt();
        }

        public int GetInt(int i)
        {
            return _contract.GetInt(i);
        }

        /// <summary>
        /// The argument goes through INumberHostAdapter. A view that already wraps a contract is
        /// passed as that original contract, and any other view is wrapped in a new
        /// INumberViewToContractHostAdapter.
        /// </summary>
        public void DoStuff(Samples.Performance.INumber number)
        {
            _contract.DoStuff(INumberHostAdapter.ViewToContractAdapter(number));
        }

        public void DoStuff(Samples.Performance.NumberStruct number)
        {
            _contract.DoStuff(NumberStructHostAdapter.ViewToContractAdapter(number));
        }

        /// <summary>
        /// The array is converted into a new contract array of the same length before the call.
        /// Nothing is copied back into numbers after the call.
        /// </summary>
        public void DoStuff(Samples.Performance.NumberStruct[] numbers)
        {
            _contract.DoStuff(NumberStructArrayHostAdapter.ViewToContractAdapter(numbers));
        }

        public void DoStuff(byte[] bytes)
        {
            _contract.DoStuff(bytes);
        }

        public void DoStuff(string s)
        {
            _contract.DoStuff(s);
        }

        /// <summary>
        /// Both directions run here: the argument is adapted view-to-contract, and the returned
        /// contract is adapted contract-to-view. If the add-in returns the same contract it
        /// received and that contract is still in this AppDomain, the host gets its original
        /// INumber object back rather than a new wrapper.
        /// </summary>
        public Samples.Performance.INumber GetNumber(Samples.Performance.INumber number)
        {
            return INumberHostAdapter.ContractToViewAdapter(_contract.GetNumber(INumberHostAdapter.ViewToContractAdapter(number)));
        }

        public Samples.Performance.INumber GetNumbers(Samples.Performance.INumber number, Samples.Performance.INumber numbers)
        {
            return INumberHostAdapter.ContractToViewAdapter(_contract.GetNumbers(INumberHostAdapter.ViewToContractAdapter(number), INumberHostAdapter.ViewToContractAdapter(numbers)));
        }

        public Samples.Performance.NumberStruct GetNumberStruct(Samples.Performance.NumberStruct number)
        {
            return NumberStructHostAdapter.ContractToViewAdapter(_contract.GetNumberStruct(NumberStructHostAdapter.ViewToContractAdapter(number)));
        }

        public Samples.Performance.INumber GetNumbers(Samples.Performance.INumber number, Samples.Performance.NumberStruct numbers)
        {
            return INumberHostAdapter.ContractToViewAdapter(_contract.GetNumbers(INumberHostAdapter.ViewToContractAdapter(number), NumberStructHostAdapter.ViewToContractAdapter(numbers)));
        }

        /// <summary>
        /// Each element is converted by numeric cast through MyEnumHostAdapter.
        /// </summary>
        public void DoStuff(Samples.Performance.MyEnum[] enums)
        {
            _contract.DoStuff(MyEnumArrayHostAdapter.ViewToContractAdapter(enums));
        }

        public Samples.Performance.INumber GetNumber()
        {
            return INumberHostAdapter.ContractToViewAdapter(_contract.GetNumber());
        }

        public Samples.Performance.NumberStruct GetNumberStruct()
        {
            return NumberStructHostAdapter.ContractToViewAdapter(_contract.GetNumberStruct());
        }

        #endregion

        internal Samples.Performance.Contracts.IAddInContract GetSourceContract()
        {
            return _contract;
        }
    }

    /// <summary>
    /// Exposes a host-side IAddIn object as an IAddInContract, the reverse of
    /// IAddInContractToViewHostAdapter. Each contract call converts its arguments to view types,
    /// calls the view, and converts the result back to a contract. ContractBase supplies the
    /// IContract members. IAddInHostAdapter matches the exact runtime type when unwrapping, so an
    /// instance of a subclass is never unwrapped.
    /// </summary>
    public class IAddInViewToContractHostAdapter : ContractBase, Samples.Performance.Contracts.IAddInContract
    {
        private Samples.Performance.IAddIn _view;

        public IAddInViewToContractHostAdapter(Samples.Performance.IAddIn view)
        {
            _view = view;
        }
        #region IAddInContract

        public virtual void DoStuff()
        {
            _view.DoStuff();
        }

        public virtual void DoStuff(int i)
        {
            _view.DoStuff(i);
        }

        public virtual int GetInt()
        {
            return _view.GetInt();
        }

        public virtual int GetInt(int i)
        {
            return _view.GetInt(i);
        }

        /// <summary>
        /// A contract that is a same-AppDomain INumberViewToContractHostAdapter is unwrapped to the
        /// view it holds. Any other contract reaches the view as a new
        /// INumberContractToViewHostAdapter.
        /// </summary>
        public virtual void DoStuff(Samples.Performance.Contracts.INumberContract number)
        {
            _view.DoStuff(INumberHostAdapter.ContractToViewAdapter(number));
        }

        public virtual void DoStuff(Samples.Performance.Contracts.NumberStructContract number)
        {
            _view.DoStuff(NumberStructHostAdapter.ContractToViewAdapter(number));
        }

        public virtual void DoStuff(Samples.Performance.Contracts.NumberStructContract[] numbers)
        {
            _view.DoStuff(NumberStructArrayHostAdapter.ContractToViewAdapter(numbers));
        }

        public virtual void DoStuff(byte[] bytes)
        {
            _view.DoStuff(bytes);
        }

        public virtual void DoStuff(string s)
        {
            _view.DoStuff(s);
        }

        public virtual Samples.Performance.Contracts.INumberContract GetNumber(Samples.Performance.Contracts.INumberContract number)
        {
            return INumberHostAdapter.ViewToContractAdapter(_view.GetNumber(INumberHostAdapter.ContractToViewAdapter(number)));
        }

        public virtual Samples.Performance.Contracts.INumberContract GetNumbers(Samples.Performance.Contracts.INumberContract number, Samples.Performance.Contracts.INumberContract numbers)
        {
            return INumberHostAdapter.ViewToContractAdapter(_view.GetNumbers(INumberHostAdapter.ContractToViewAdapter(number), INumberHostAdapter.ContractToViewAdapter(numbers)));
        }

        public virtual Samples.Performance.Contracts.NumberStructContract GetNumberStruct(Samples.Performance.Contracts.NumberStructContract number)
        {
            return NumberStructHostAdapter.ViewToContractAdapter(_view.GetNumberStruct(NumberStructHostAdapter.ContractToViewAdapter(number)));
        }

        public virtual Samples.Performance.Contracts.INumberContract GetNumbers(Samples.Performance.Contracts.INumberContract number, Samples.Performance.Contracts.NumberStructContract numbers)
        {
            return INumberHostAdapter.ViewToContractAdapter(_view.GetNumbers(INumberHostAdapter.ContractToViewAdapter(number), NumberStructHostAdapter.ContractToViewAdapter(numbers)));
        }

        /// <summary>
        /// MyEnum here is the contract enum. Each element is cast to the view enum by its
        /// underlying value.
        /// </summary>
        public virtual void DoStuff(Samples.Performance.Contracts.MyEnum[] enums)
        {
            _view.DoStuff(MyEnumArrayHostAdapter.ContractToViewAdapter(enums));
        }

        public virtual Samples.Performance.Contracts.INumberContract GetNumber()
        {
            return INumberHostAdapter.ViewToContractAdapter(_view.GetNumber());
        }

        public virtual Samples.Performance.Contracts.NumberStructContract GetNumberStruct()
        {
            return NumberStructHostAdapter.ViewToContractAdapter(_view.GetNumberStruct());
        }
        #endregion

        internal Samples.Performance.IAddIn GetSourceView()
        {
            return _view;
        }
    }

    /// <summary>
    /// Exposes a host INumber as an INumberContract and reads Number from the view on every access.
    /// ContractBase provides the IContract members.
    /// </summary>
    public class INumberViewToContractHostAdapter : ContractBase, Samples.Performance.Contracts.INumberContract
    {
        private Samples.Performance.INumber _view;

        public INumberViewToContractHostAdapter(Samples.Performance.INumber view)
        {
            _view = view;
        }
        #region INumberContract Members

        public int Number
        {
            get { return _view.Number; }
        }

        #endregion

        /// <summary>
        /// Lets INumberHostAdapter.ContractToViewAdapter return the wrapped view instead of
        /// wrapping this contract again.
        /// </summary>
        internal Samples.Performance.INumber GetSourceView()
        {
            return _view;
        }

    }

    /// <summary>
    /// Chooses between unwrapping and wrapping for INumber. Unwrapping happens only when the
    /// runtime type is exactly one of this file's INumber adapter classes. Subclasses and other
    /// implementations always get a new wrapper.
    /// </summary>
    public class INumberHostAdapter
    {
        internal static Samples.Performance.INumber ContractToViewAdapter(Samples.Performance.Contracts.INumberContract contract)
        {
            // Only an object in this AppDomain is checked for unwrapping. A contract reached
            // through a remoting proxy always gets a new adapter.
            if (!RemotingServices.IsObjectOutOfAppDomain(contract))
            {
                // We are inside of a Zero AddIn world!  No adapters for us!
                if (contract.GetType().Equals(typeof(Samples.Performance.HostSideAdapters.INumberViewToContractHostAdapter)))
                {
                    return ((Samples.Performance.HostSideAdapters.INumberViewToContractHostAdapter)contract).GetSourceView();
                }

            }

            // Reached for a contract in another AppDomain, or for a local contract of any type
            // other than exactly INumberViewToContractHostAdapter.
            return new Samples.Performance.HostSideAdapters.INumberContractToViewHostAdapter(contract);
        }

        /// <summary>
        /// Unlike ContractToViewAdapter, this direction makes no AppDomain check. A view whose type
        /// is exactly INumberContractToViewHostAdapter is always unwrapped to its contract.
        /// </summary>
        internal static Samples.Performance.Contracts.INumberContract ViewToContractAdapter(Samples.Performance.INumber view)
        {
            // We are inside of a Zero AddIn world!  No adapters for us!
            if (view.GetType().Equals(typeof(Samples.Performance.HostSideAdapters.INumberContractToViewHostAdapter)))
            {
                return ((Samples.Performance.HostSideAdapters.INumberContractToViewHostAdapter)view).GetSourceContract();
            }
            return new Samples.Performance.HostSideAdapters.INumberViewToContractHostAdapter(view);
        }
    }

    /// <summary>
    /// Each direction copies into a new array of the same length. An empty array gives an empty
    /// array, and a null array throws NullReferenceException at Length.
    /// </summary>
    public class MyEnumArrayHostAdapter
    {
        public static Samples.Performance.MyEnum[] ContractToViewAdapter(Samples.Performance.Contracts.MyEnum[] contract)
        {
            MyEnum[] retval = new MyEnum[contract.Length];
            for (int i = 0; i < contract.Length; i++)
            {
                retval[i] = MyEnumHostAdapter.ContractToViewAdapter(contract[i]);
            }
            return retval;
        }

        public static Samples.Performance.Contracts.MyEnum[] ViewToContractAdapter(Samples.Performance.MyEnum[] view)
        {
            Samples.Performance.Contracts.MyEnum[] retval = new Samples.Performance.Contracts.MyEnum[view.Length];
            for (int i = 0; i < view.Length; i++)
            {
                retval[i] = MyEnumHostAdapter.ViewToContractAdapter(view[i]);
            }
            return retval;
        }
    }

    /// <summary>
    /// Uses the same element-by-element copy as the enum array adapter, with
    /// NumberStructHostAdapter for each element. For example, a three-element view array yields a
    /// new three-element contract array whose items are built from each Value in order.
    /// </summary>
    public class NumberStructArrayHostAdapter
    {
        public static Samples.Performance.NumberStruct[] ContractToViewAdapter(Samples.Performance.Contracts.NumberStructContract[] contract)
        {
            Samples.Performance.NumberStruct[] retval = new Samples.Performance.NumberStruct[contract.Length];
            for (int i = 0; i < contract.Length; i++)
            {
                retval[i] = NumberStructHostAdapter.ContractToViewAdapter(contract[i]);
            }
            return retval;
        }

        public static Samples.Performance.Contracts.NumberStructContract[] ViewToContractAdapter(Samples.Performance.NumberStruct[] view)
        {
            Samples.Performance.Contracts.NumberStructContract[] retval = new Samples.Performance.Contracts.NumberStructContract[view.Length];
            for (int i = 0; i < view.Length; i++)
            {
                retval[i] = NumberStructHostAdapter.ViewToContractAdapter(view[i]);
            }
            return retval;
        }
    }

    /// <summary>
    /// Applies the same wrap-or-unwrap rules as INumberHostAdapter to IAddIn. A local
    /// IAddInViewToContractHostAdapter is unwrapped to its view, and an
    /// IAddInContractToViewHostAdapter view is unwrapped to its contract. Anything else gets a new
    /// adapter.
    /// </summary>
    public class IAddInHostAdapter
    {
        internal static Samples.Performance.IAddIn ContractToViewAdapter(Samples.Performance.Contracts.IAddInContract contract)
        {
            if (!RemotingServices.IsObjectOutOfAppDomain(contract))
            {
                // We are inside of a Zero AddIn world!  No adapters for us!
                if (contract.GetType().Equals(typeof(Samples.Performance.HostSideAdapters.IAddInViewToContractHostAdapter)))
                {
                    return ((Samples.Performance.HostSideAdapters.IAddInViewToContractHostAdapter)contract).GetSourceView();
                }

            }

            return new Samples.Performance.HostSideAdapters.IAddInContractToViewHostAdapter(contract);
        }

        internal static Samples.Performance.Contracts.IAddInContract ViewToContractAdapter(Samples.Performance.IAddIn view)
        {
            // We are inside of a Zero AddIn world!  No adapters for us!
            if (view.GetType().Equals(typeof(Samples.Performance.HostSideAdapters.IAddInContractToViewHostAdapter)))
            {
                return ((Samples.Performance.HostSideAdapters.IAddInContractToViewHostAdapter)view).GetSourceContract();
            }
            return new Samples.Performance.HostSideAdapters.IAddInViewToContractHostAdapter(view);
        }
    }

    /// <summary>
    /// Converts by casting the underlying numeric value, so members are matched by number and not
    /// by name. A value with no named member in the target enum still passes through unchanged as
    /// that number.
    /// </summary>
    public class MyEnumHostAdapter
    {
        internal static Samples.Performance.MyEnum ContractToViewAdapter(Samples.Performance.Contracts.MyEnum contract)
        {
            return (MyEnum)contract;
        }
        internal static Samples.Performance.Contracts.MyEnum ViewToContractAdapter(Samples.Performance.MyEnum view)
        {
            return (Samples.Performance.Contracts.MyEnum)view;
        }
    }
}
