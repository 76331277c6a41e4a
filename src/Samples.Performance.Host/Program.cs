/*
 * Times calls across the add-in pipeline from the host side. Main updates the add-in store for the
 * program's own folder and activates the first add-in whose host view is IAddIn. It builds one set
 * of arguments that every call reuses and hands each member call to Time as a lambda. Time runs
 * the lambda the requested number of times under a Stopwatch and writes one line per member. Void
 * members pass through the Action overload, which makes them return null, so their lines get no
 * "returned" suffix.
 */
using System;
using System.AddIn.Hosting;
using System.Diagnostics;
using System.IO;

namespace Samples.Performance
{
    /// <summary>
    /// Activates the add-in through the pipeline that the build lays out beside this program, then
    /// calls each IAddIn member the given number of times and prints how long each kind of crossing took.
    /// </summary>
    public static class Program
    {
        public static void Main(string[] args)
        {
            // An optional first argument sets the call count, and without it each member runs
            // 10000 times; a non-numeric argument makes int.Parse throw.
            int count = args.Length > 0 ? int.Parse(args[0]) : 10000;
            string root = Path.GetDirectoryName(typeof(Program).Assembly.Location);
            AddInStore.Update(root);
            // FindAddIns only reads what Update recorded for the same folder, so the order
            // matters; indexing [0] throws when no complete pipeline was found.
            IAddIn addIn = AddInStore.FindAddIns(typeof(IAddIn), root)[0].Activate<IAddIn>(AddInSecurityLevel.FullTrust);

            INumber number = new NumberObject(5);
            NumberStruct numberStruct = new NumberStruct(5);
            NumberStruct[] numberStructs = new NumberStruct[100];
            byte[] bytes = new byte[1000];
            MyEnum[] enums = { MyEnum.a, MyEnum.b };

            Time("DoStuff()", count, () => addIn.DoStuff());
            Time("DoStuff(int)", count, () => addIn.DoStuff(5));
            Time("GetInt()", count, () => addIn.GetInt());
            Time("GetInt(int)", count, () => addIn.GetInt(5));
            Time("DoStuff(INumber)", count, () => addIn.DoStuff(number));
            Time("DoStuff(NumberStruct)", count, () => addIn.DoStuff(numberStruct));
            Time("DoStuff(NumberStruct[100])", count, () => addIn.DoStuff(numberStructs));
            Time("DoStuff(byte[1000])", count, () => addIn.DoStuff(bytes));
            Time("DoStuff(string)", count, () => addIn.DoStuff("stuff"));
            Time("GetNumber(INumber)", count, () => addIn.GetNumber(number));
            Time("GetNumbers(INumber, INumber)", count, () => addIn.GetNumbers(number, number));
            Time("GetNumberStruct(NumberStruct)", count, () => addIn.GetNumberStruct(numberStruct));
            Time("GetNumbers(INumber, NumberStruct)", count, () => addIn.GetNumbers(number, numberStruct));
            Time("DoStuff(MyEnum[])", count, () => addIn.DoStuff(enums));
            Time("GetNumber()", count, () => addIn.GetNumber());
            Time("GetNumberStruct()", count, () => addIn.GetNumberStruct());
        }

        /// <summary>
        /// Adapts a void call to the Func overload by returning null, which the printing step
        /// treats as nothing returned.
        /// </summary>
        private static void Time(string call, int count, Action action)
        {
            Time(call, count, () => { action(); return null; });
        }

        /// <summary>Prints the call, the count, the elapsed time and the number the last call returned.</summary>
        private static void Time(string call, int count, Func<object> function)
        {
            object result = null;
            Stopwatch watch = Stopwatch.StartNew();
            for (int i = 0; i < count; i++)
                result = function();
            watch.Stop();
            // Only the last call's result is shown. An INumber prints its Number, a NumberStruct
            // its Value, and anything else prints as it is. For example, GetNumberStruct() gives a
            // struct with Value 42, which prints as ", returned 42".
            object value = result is INumber ? ((INumber)result).Number : result is NumberStruct ? ((NumberStruct)result).Value : result;
            Console.WriteLine("{0}: {1} calls, {2:0.000} ms{3}", call, count, watch.Elapsed.TotalMilliseconds, value == null ? "" : ", returned " + value);
        }

        /// <summary>
        /// Host-side INumber passed into the add-in; a separate type from the add-in's NumberObject
        /// of the same name.
        /// </summary>
        private sealed class NumberObject : INumber
        {
            private readonly int _number;

            public NumberObject(int number)
            {
                _number = number;
            }

            public int Number { get { return _number; } }
        }
    }
}
