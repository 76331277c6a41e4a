/*
 * Defines the add-in side contract for a System.AddIn pipeline. The contract is one interface
 * whose overloads pass nothing, ints, a read-only number interface, a struct, arrays, strings and
 * enum arrays, together with the number interface and enum those calls use.
 */
using System.AddIn.Pipeline;

namespace Samples.Performance
{
    /// <summary>
    /// The AddInBase attribute marks IAddIn as the view type that add-in discovery matches
    /// implementations against.
    /// </summary>
    [AddInBase()]
    public interface IAddIn
    {
        void DoStuff();
        void DoStuff(int i);
        int GetInt();
        int GetInt(int i);
        void DoStuff(INumber number);
        void DoStuff(NumberStruct number);
        void DoStuff(NumberStruct[] numbers);
        void DoStuff(byte[] bytes);
        void DoStuff(string s);
        INumber GetNumber(INumber number);
        INumber GetNumbers(INumber number, INumber numbers);
        NumberStruct GetNumberStruct(NumberStruct number);
        INumber GetNumbers(INumber number, NumberStruct numbers);
        void DoStuff(MyEnum[] enums);
        INumber GetNumber();
        NumberStruct GetNumberStruct();
    }

    public interface INumber
    {
        int Number
        {
            get;
        }
    }

    public enum MyEnum { a, b }
}
