/*
 * Converts values between the add-in's view types and the contract types that cross the isolation
 * boundary, in both directions. Interfaces are wrapped: a contract becomes an object implementing
 * the view, and a view becomes a ContractBase-derived object implementing the contract. Each
 * interface adapter pair checks for its own wrapper first and unwraps it, so an object passed out
 * and back returns as the original. Structs, struct arrays and enums are copied value by value
 * rather than wrapped.
 */
using System;
using System.AddIn.Pipeline;
using Samples.Performance.Contracts;
using System.AddIn.Contract;
using System.Runtime.Remoting;
namespace Samples.Performance.AddInSideAdapters
{
    /// <summary>
    /// Paired conversion helpers for INumber; the two methods undo each other's wrapping.
    /// </summary>
    public class INumberAddInAdapter
    {
        /// <summary>
        /// Only a contract living in this AppDomain can be the wrapper built by
        /// ViewToContractAdapter, so a contract from another domain always gets a new view wrapper.
        /// The exact type comparison means a subclass of the wrapper is wrapped again, not
        /// unwrapped. For example, a view v sent out as wrapper w and passed back in here returns v
        /// itself.
        /// </summary>
        internal static INumber ContractToViewAdapter(INumberContract contract)
        {
            if( !RemotingServices.IsObjectOutOfAppDomain(contract) &&  contract.GetType().Equals( typeof(INumberViewToContractAddInAdapter)  )  )
                     return ((INumberViewToContractAddInAdapter)contract).GetSourceView();
                return new INumberContractToViewAddInAdapter( contract );
        }

        /// <summary>
        /// A null view throws NullReferenceException at GetType, before any wrapping.
        /// </summary>
        internal static INumberContract ViewToContractAdapter(INumber view)
        {
            // An INumber that is already a view over a contract is handed back as that contract,
            // so a round trip adds no second layer.
            if(view.GetType().Equals(typeof(INumberContractToViewAddInAdapter)))
                return ((INumberContractToViewAddInAdapter)view).GetSourceContract();
            return new INumberViewToContractAddInAdapter(view);
        }
    }
     /// <summary>
     /// Converts element by element into a new array of the same length, so an empty array gives an
     /// empty array. A null array throws at Length.
     /// </summary>
     public class NumberStructArrayAddInAdapter
    {

        /// <summary>
        /// Three contracts with values 1, 2 and 3 give three new NumberStruct values 1, 2 and 3;
        /// nothing is shared with the input array.
        /// </summary>
        public static NumberStruct[] ContractToViewAdapter( NumberStructContract[] contract)
        {
            NumberStruct[] toReturn = new NumberStruct[contract.Length];

            for(int i = 0 ; i < contract.Length ; i++)
                toReturn[i] = NumberStructAddInAdapter.ContractToViewAdapter(contract[i]);
            return toReturn;
        }
         public static NumberStructContract[] ViewToContractAdapter(NumberStruct[] view)
        {
            NumberStructContract[] toReturn = new NumberStructContract[view.Length] ;

            for( int i = 0 ; i < view.Length ; i++ )
                toReturn[i] = NumberStructAddInAdapter.ViewToContractAdapter(view[i]);
            return toReturn;
        }
    }
/// <summary>
/// Presents a remote INumberContract as an INumber to add-in code, forwarding every read to the
/// contract.
/// </summary>
public class INumberContractToViewAddInAdapter : INumber
{
     INumberContract _contract;
     /// <summary>
     /// Holding a ContractHandle acquires a lifetime token on the contract, keeping it alive for as
     /// long as this wrapper exists.
     /// </summary>
     ContractHandle _handle;

 static INumberContractToViewAddInAdapter()
 {
 }

 public INumberContractToViewAddInAdapter (INumberContract contract)
 {
     _contract = contract;
     _handle = new ContractHandle(contract);
 }

public int  Number
{ get 
   { return _contract.Number;}
  }

 /// <summary>
 /// Lets INumberAddInAdapter.ViewToContractAdapter unwrap this view back to the contract it came
 /// from.
 /// </summary>
 internal INumberContract GetSourceContract() { return _contract; }
}

 /// <summary>
 /// Same unwrap-or-wrap rule as INumberAddInAdapter, applied to the add-in interface itself.
 /// </summary>
 public class IAddInAddInAdapter
    {
        internal static IAddIn ContractToViewAdapter(IAddInContract contract)
        {
            if(!RemotingServices.IsObjectOutOfAppDomain(contract) && contract.GetType().Equals(typeof(IAddInViewToContractAddInAdapter)))
                return ((IAddInViewToContractAddInAdapter)contract).GetSourceView();
            return new IAddInContractToViewAddInAdapter( contract );
        }

        internal static IAddInContract ViewToContractAdapter(IAddIn view)
        {
            if(view.GetType().Equals(typeof(IAddInContractToViewAddInAdapter)))
                return ((IAddInContractToViewAddInAdapter)view).GetSourceContract();
            return new IAddInViewToContractAddInAdapter(view);
        }
    }
/// <summary>
/// Presents an IAddInContract as an IAddIn. Each call converts view arguments to contracts, calls
/// the contract, and converts any result back to a view. Primitives, strings and byte arrays pass
/// through unchanged.
/// </summary>
public class IAddInContractToViewAddInAdapter : IAddIn
{
     IAddInContract _contract;
     ContractHandle _handle;

 static IAddInContractToViewAddInAdapter()
 {
 }

 public IAddInContractToViewAddInAdapter (IAddInContract contract)
 {
     _contract = contract;
     _handle = new ContractHandle(contract);
 }
public void DoStuff()
{_contract.DoStuff();}

public void DoStuff( int i)
{_contract.DoStuff(i);}

public int GetInt()
{return _contract.GetInt();}

public int GetInt( int i)
{return _contract.GetInt(i);}

/// <summary>
/// Passing an INumber that came from the contract side hands back the original contract rather than
/// a new wrapper.
/// </summary>
public void DoStuff( INumber number)
{_contract.DoStuff(INumberAddInAdapter.ViewToContractAdapter(number));}

public void DoStuff( NumberStruct number)
{_contract.DoStuff(NumberStructAddInAdapter.ViewToContractAdapter(number));}

public void DoStuff( NumberStruct [] numbers)
{_contract.DoStuff(NumberStructArrayAddInAdapter.ViewToContractAdapter(numbers));}

public void DoStuff( byte [] bytes)
{_contract.DoStuff(bytes);}

public void DoStuff( string s)
{_contract.DoStuff(s);}

public INumber GetNumber( INumber number)
{return INumberAddInAdapter.ContractToViewAdapter(_contract.GetNumber(INumberAddInAdapter.ViewToContractAdapter(number)));}

/// <summary>
/// Both arguments are converted separately, so each is either unwrapped or wrapped on its own.
/// </summary>
public INumber GetNumbers( INumber number, INumber numbers)
{return INumberAddInAdapter.ContractToViewAdapter(_contract.GetNumbers(INumberAddInAdapter.ViewToContractAdapter(number),INumberAddInAdapter.ViewToContractAdapter(numbers)));}

public NumberStruct GetNumberStruct( NumberStruct number)
{return NumberStructAddInAdapter.ContractToViewAdapter(_contract.GetNumberStruct(NumberStructAddInAdapter.ViewToContractAdapter(number)));}

public INumber GetNumbers( INumber number, NumberStruct numbers)
{return INumberAddInAdapter.ContractToViewAdapter(_contract.GetNumbers(INumberAddInAdapter.ViewToContractAdapter(number),NumberStructAddInAdapter.ViewToContractAdapter(numbers)));}

public void DoStuff( MyEnum [] enums)
{_contract.DoStuff(MyEnumArrayAddInAdapter.ViewToContractAdapter(enums));}

public INumber GetNumber( )
{return INumberAddInAdapter.ContractToViewAdapter(_contract.GetNumber());}

public NumberStruct GetNumberStruct( )
{return NumberStructAddInAdapter.ContractToViewAdapter(_contract.GetNumberStruct());}

 internal IAddInContract GetSourceContract() { return _contract; }
}
     /// <summary>
     /// Same per-element copy as the struct array adapter, but between the view and contract enum
     /// types.
     /// </summary>
     public class MyEnumArrayAddInAdapter
    {

        public static MyEnum[] ContractToViewAdapter( Samples.Performance.Contracts.MyEnum[] contract)
        {
            MyEnum[] toReturn = new MyEnum[contract.Length];

            for(int i = 0 ; i < contract.Length ; i++)
                toReturn[i] = MyEnumAddInAdapter.ContractToViewAdapter(contract[i]);
            return toReturn;
        }
         public static Samples.Performance.Contracts.MyEnum[] ViewToContractAdapter(MyEnum[] view)
        {
            Samples.Performance.Contracts.MyEnum[] toReturn = new Samples.Performance.Contracts.MyEnum[view.Length] ;

            for( int i = 0 ; i < view.Length ; i++ )
                toReturn[i] = MyEnumAddInAdapter.ViewToContractAdapter(view[i]);
            return toReturn;
        }
    }
     /// <summary>
     /// The view and contract enums share the same simple name and are told apart only by
     /// namespace.
     /// </summary>
     public class MyEnumAddInAdapter
    {

        internal static MyEnum ContractToViewAdapter(Samples.Performance.Contracts.MyEnum contract)
        {
            // The explicit cast keeps the underlying numeric value, so members match by number,
            // not by name.
            return ((MyEnum)contract);
        }
        internal static Samples.Performance.Contracts.MyEnum ViewToContractAdapter(MyEnum view)
        {
            return ((Samples.Performance.Contracts.MyEnum)view);
        }
    }
     /// <summary>
     /// Struct conversion copies only Value into a new struct, so changes on one side never reach
     /// the other.
     /// </summary>
     public class NumberStructAddInAdapter
    {

        public static NumberStruct ContractToViewAdapter( NumberStructContract contract)
        {
            return new NumberStruct(contract.Value);
        }
        public static NumberStructContract ViewToContractAdapter( NumberStruct view)
        {
            return new NumberStructContract(view.Value);
        }
    }
    /// <summary>
    /// Presents an add-in INumber as an INumberContract that can cross the boundary, getting its
    /// lifetime support from ContractBase.
    /// </summary>
    public class INumberViewToContractAddInAdapter : ContractBase, INumberContract
    {
 INumber _view;

 public INumberViewToContractAddInAdapter (INumber view)
 {
_view = view;
}

public int  Number
{ get 
   { return _view.Number;}
  }
/// <summary>
/// Lets INumberAddInAdapter.ContractToViewAdapter return the original view when this wrapper comes
/// back in the same domain.
/// </summary>
internal INumber GetSourceView() { return _view; }
}
     /// <summary>
     /// The AddInAdapter attribute marks this type as the add-in-side adapter the System.AddIn
     /// pipeline builds around the activated add-in's IAddIn view. Its members mirror those of
     /// IAddInContractToViewAddInAdapter with the conversions reversed. They are virtual, so a
     /// subclass can override them.
     /// </summary>
     [AddInAdapter]
    public class IAddInViewToContractAddInAdapter : ContractBase, IAddInContract
    {
        IAddIn _view;

        public IAddInViewToContractAddInAdapter(IAddIn view)
        {
            _view = view;
        }

        public virtual void DoStuff( ){_view.DoStuff();}

        public virtual void DoStuff( int i){_view.DoStuff(i);}

        public virtual int GetInt( ){return _view.GetInt();}

        public virtual int GetInt( int i){return _view.GetInt(i);}

        /// <summary>
        /// An incoming contract that wraps one of the add-in's own INumber views is unwrapped to
        /// that view, not wrapped again.
        /// </summary>
        public virtual void DoStuff( INumberContract number){_view.DoStuff(INumberAddInAdapter.ContractToViewAdapter(number));}

        public virtual void DoStuff( NumberStructContract number){_view.DoStuff(NumberStructAddInAdapter.ContractToViewAdapter(number));}

        public virtual void DoStuff( NumberStructContract [] numbers){_view.DoStuff(NumberStructArrayAddInAdapter.ContractToViewAdapter(numbers));}

        public virtual void DoStuff( byte [] bytes){_view.DoStuff(bytes);}

        public virtual void DoStuff( string s){_view.DoStuff(s);}

        /// <summary>
        /// The argument is converted to a view, the add-in's result is converted back to a
        /// contract, and a result that is itself a view over a contract returns as that contract.
        /// </summary>
        public virtual INumberContract GetNumber( INumberContract number){return INumberAddInAdapter.ViewToContractAdapter(_view.GetNumber(INumberAddInAdapter.ContractToViewAdapter(number)));}

        public virtual INumberContract GetNumbers( INumberContract number, INumberContract numbers){return INumberAddInAdapter.ViewToContractAdapter(_view.GetNumbers(INumberAddInAdapter.ContractToViewAdapter(number),INumberAddInAdapter.ContractToViewAdapter(numbers)));}

        public virtual NumberStructContract GetNumberStruct( NumberStructContract number){return NumberStructAddInAdapter.ViewToContractAdapter(_view.GetNumberStruct(NumberStructAddInAdapter.ContractToViewAdapter(number)));}

        public virtual INumberContract GetNumbers( INumberContract number, NumberStructContract numbers){return INumberAddInAdapter.ViewToContractAdapter(_view.GetNumbers(INumberAddInAdapter.ContractToViewAdapter(number),NumberStructAddInAdapter.ContractToViewAdapter(numbers)));}

        public virtual void DoStuff( Samples.Performance.Contracts.MyEnum [] enums){_view.DoStuff(MyEnumArrayAddInAdapter.ContractToViewAdapter(enums));}

        public virtual INumberContract GetNumber( ){return INumberAddInAdapter.ViewToContractAdapter(_view.GetNumber());}

        public virtual NumberStructContract GetNumberStruct( ){return NumberStructAddInAdapter.ViewToContractAdapter(_view.GetNumberStruct());}

        /// <summary>
        /// Used by IAddInAddInAdapter.ContractToViewAdapter to recover the add-in's view when this
        /// wrapper comes back in the same AppDomain.
        /// </summary>
        internal IAddIn GetSourceView() { return _view; }
    }
}
