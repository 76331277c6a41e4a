/*
 * Implements the add-in side of each IAddIn member as a no-op or an echo, so the host can time
 * pipeline crossings. Void members ignore their arguments, getters hand an argument straight back,
 * and the parameterless getters read one fixed NumberObject.
 */
using System.AddIn;

namespace Samples.Performance
{
    /// <summary>
    /// The far end of each measured call: it takes its arguments and does nothing more, so what is
    /// timed is the crossing itself.
    /// </summary>
    [AddIn("PerformanceAddIn")]
    public class PerformanceAddIn : IAddIn
    {
        /// <summary>
        /// GetInt(), GetNumber() and GetNumberStruct() all read this one object, so all three
        /// report 42.
        /// </summary>
        private readonly NumberObject _number = new NumberObject(42);

        public void DoStuff() { }

        public void DoStuff(int i) { }

        public int GetInt() { return _number.Number; }

        public int GetInt(int i) { return i; }

        public void DoStuff(INumber number) { }

        public void DoStuff(NumberStruct number) { }

        public void DoStuff(NumberStruct[] numbers) { }

        public void DoStuff(byte[] bytes) { }

        public void DoStuff(string s) { }

        public INumber GetNumber(INumber number) { return number; }

        /// <summary>
        /// The second argument is ignored and only the first comes back.
        /// </summary>
        public INumber GetNumbers(INumber number, INumber numbers) { return number; }

        public NumberStruct GetNumberStruct(NumberStruct number) { return number; }

        public INumber GetNumbers(INumber number, NumberStruct numbers) { return number; }

        public void DoStuff(MyEnum[] enums) { }

        public INumber GetNumber() { return _number; }

        /// <summary>
        /// Builds a new struct from the shared object on every call, so it carries the same 42 that
        /// GetInt() returns.
        /// </summary>
        public NumberStruct GetNumberStruct() { return new NumberStruct(_number.Number); }
    }

    internal class NumberObject : INumber
    {
        private readonly int _number;

        public NumberObject(int number)
        {
            _number = number;
        }

        public int Number { get { return _number; } }
    }
}
