/*
 * Tests the performance sample whole and in parts. Two tests update the add-in store at the host's
 * build folder and activate the first IAddIn there, then check returned values and object
 * identity. One test wraps a Recorder directly in both adapters to see how each kind of argument
 * arrives on the add-in side. The last test runs the host program with a count of 2 and checks its
 * console output.
 */
extern alias AddInView;
using System;
using System.AddIn.Hosting;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using Samples.Performance;
using Samples.Performance.AddInSideAdapters;
using Samples.Performance.HostSideAdapters;
using Xunit;
using View = AddInView::Samples.Performance;

public class PerformanceTests
{
    /// <summary>The pipeline that the build lays out beside the host.</summary>
    private static readonly string PipelineRoot = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../src/Samples.Performance.Host/bin"));

    private static IAddIn Activate()
    {
        AddInStore.Update(PipelineRoot);
        return AddInStore.FindAddIns(typeof(IAddIn), PipelineRoot)[0].Activate<IAddIn>(AddInSecurityLevel.FullTrust);
    }

    [Fact]
    public void ActivatedAddInHandsValuesBack()
    {
        IAddIn addIn = Activate();

        Assert.Equal(7, addIn.GetInt(7));
        Assert.Equal(5, addIn.GetNumberStruct(new NumberStruct(5)).Value);
    }

    [Fact]
    public void HostObjectComesBackAsItself()
    {
        IAddIn addIn = Activate();
        INumber number = new NumberObject(1);

        // Same, not Equal: the host's object must come back through both adapters as the very
        // instance that was passed in.
        Assert.Same(number, addIn.GetNumber(number));
        Assert.Same(number, addIn.GetNumbers(number, new NumberObject(2)));
    }

    [Fact]
    public void AdaptersConvertEachKindOfArgument()
    {
        Recorder recorder = new Recorder();
        // The add-in adapter wraps the Recorder and the host adapter wraps that, with no store or
        // activation, so each call passes through both adapters.
        IAddIn addIn = new IAddInContractToViewHostAdapter(new IAddInViewToContractAddInAdapter(recorder));

        addIn.DoStuff(new[] { new NumberStruct(1), new NumberStruct(2) });
        addIn.DoStuff(new[] { MyEnum.b, MyEnum.a });
        addIn.DoStuff(new byte[] { 3, 4 });
        addIn.DoStuff("five");
        addIn.DoStuff(new NumberObject(6));

        // Received holds the entries in call order, so indexes 0 to 4 match the five calls above.
        // Arrays are cast to the view's own types.
        Assert.Equal(new[] { 1, 2 }, ((View.NumberStruct[])recorder.Received[0]).Select(s => s.Value));
        Assert.Equal(new[] { View.MyEnum.b, View.MyEnum.a }, (View.MyEnum[])recorder.Received[1]);
        Assert.Equal(new byte[] { 3, 4 }, (byte[])recorder.Received[2]);
        Assert.Equal("five", recorder.Received[3]);
        // The host's NumberObject does not arrive as itself; the Recorder gets an adapter that
        // still reads 6.
        View.INumber number = Assert.IsType<INumberContractToViewAddInAdapter>(recorder.Received[4]);
        Assert.Equal(6, number.Number);
    }

    [Fact]
    public void HostPrintsOneLinePerMember()
    {
        TextWriter console = Console.Out;
        StringWriter output = new StringWriter();
        Console.SetOut(output);
        try
        {
            // Calls the host's Main with "2", so each member runs twice; finally restores the
            // console even if Main throws.
            Assembly.LoadFrom(Path.Combine(PipelineRoot, "PerformanceHost.exe")).EntryPoint.Invoke(null, new object[] { new[] { "2" } });
        }
        finally
        {
            Console.SetOut(console);
        }

        string[] lines = output.ToString().Split(new[] { Environment.NewLine }, StringSplitOptions.RemoveEmptyEntries);
        // The text before ": 2 calls, " is taken as the member label, and there must be 16
        // distinct labels, one per Time call in Main.
        Assert.Equal(16, lines.Select(l => l.Substring(0, l.IndexOf(": 2 calls, "))).Distinct().Count());
        // 42 comes from the add-in's own NumberObject, so this shows the call reached the
        // activated add-in.
        Assert.Contains(lines, l => l.StartsWith("GetNumberStruct(): 2 calls, ") && l.EndsWith(" ms, returned 42"));
    }

    private sealed class NumberObject : INumber
    {
        public NumberObject(int number)
        {
            Number = number;
        }

        public int Number { get; private set; }
    }

    /// <summary>An add-in view that records each argument that reaches it.</summary>
    private sealed class Recorder : View.IAddIn
    {
        public readonly List<object> Received = new List<object>();

        public void DoStuff() { }
        public void DoStuff(int i) { }
        public int GetInt() { return 0; }
        public int GetInt(int i) { return i; }
        public void DoStuff(View.INumber number) { Received.Add(number); }
        public void DoStuff(View.NumberStruct number) { }
        public void DoStuff(View.NumberStruct[] numbers) { Received.Add(numbers); }
        public void DoStuff(byte[] bytes) { Received.Add(bytes); }
        public void DoStuff(string s) { Received.Add(s); }
        public View.INumber GetNumber(View.INumber number) { return number; }
        public View.INumber GetNumbers(View.INumber number, View.INumber numbers) { return number; }
        public View.NumberStruct GetNumberStruct(View.NumberStruct number) { return number; }
        public View.INumber GetNumbers(View.INumber number, View.NumberStruct numbers) { return number; }
        public void DoStuff(View.MyEnum[] enums) { Received.Add(enums); }
        public View.INumber GetNumber() { return null; }
        public View.NumberStruct GetNumberStruct() { return default(View.NumberStruct); }
    }
}
