/*
 * Declares a contract of overloaded methods that take or return no value, ints, strings, byte
 * arrays, enum arrays, a read-only int-wrapping struct or arrays of it, and references through a
 * one-int interface; implementers supply all behavior.
 */
using System;

namespace Samples.Performance
{
    public struct NumberStruct
    {
        /// <summary>
        /// Set only by the constructor, so default(NumberStruct) or new NumberStruct() reports
        /// Value 0.
        /// </summary>
        private int _value;

        public NumberStruct(int value)
        {
            _value = value;
        }

        public int Value { get { return _value; } }
    }

    public  interface IAddIn
    {
        void DoStuff();

        void DoStuff(int i);

        int GetInt();

        int GetInt(int i);

        void DoStuff(INumber number);

        void DoStuff(NumberStruct number);

        void DoStuff(NumberStruct[] numbers);

        void DoStuff(byte[] bytes);

        void DoStuff(String s);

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
        int Number { get; }
    }

    public enum MyEnum
    {
        /// <summary>
        /// With default numbering, a is 0 and b is 1.
        /// </summary>
        a,b
    }
}
