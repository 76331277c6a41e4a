/*
 * Defines the types an add-in pipeline passes across its boundary: a serializable struct holding
 * one int, an add-in contract whose overloads send and return ints, strings, byte arrays, enum
 * arrays, that struct, struct arrays and number contracts, and a number contract exposing a
 * read-only int.
 */
using System;
using System.AddIn.Pipeline;
using System.AddIn.Contract;

namespace Samples.Performance.Contracts 
{
    [Serializable]
    public struct NumberStructContract
    {
        /// <summary>
        /// Only the constructor sets this field, so Value never changes after construction, and a
        /// default instance reports 0.
        /// </summary>
        private int _number;
        public int Value { get { return _number; } }
        public NumberStructContract(int value)
        {
            _number = value;
        }
    }

    /// <summary>
    /// AddInContract marks this interface as the contract an add-in pipeline is built on.
    /// </summary>
    [AddInContract]
    public interface IAddInContract : IContract
    {
        void DoStuff();
        void DoStuff(int i);
        int GetInt();
        int GetInt(int i);
        void DoStuff(INumberContract number);
        void DoStuff(NumberStructContract number);
        void DoStuff(NumberStructContract[] numbers);
        void DoStuff(byte[] bytes);
        void DoStuff(string s);
        INumberContract GetNumber(INumberContract number);
        INumberContract GetNumbers(INumberContract number, INumberContract numbers);
        NumberStructContract GetNumberStruct(NumberStructContract number);
        INumberContract GetNumbers(INumberContract number, NumberStructContract numbers);
        void DoStuff(MyEnum[] enums);
        INumberContract GetNumber();
        NumberStructContract GetNumberStruct();
    }

    /// <summary>
    /// Deriving from IContract lets number objects travel through the pipeline as contracts.
    /// </summary>
    public interface INumberContract : IContract
    {
        int Number { get; }
    }

    public enum MyEnum { a, b };
}
