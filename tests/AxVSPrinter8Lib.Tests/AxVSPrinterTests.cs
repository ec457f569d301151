/*
 * Tests the AxVSPrinter wrapper without the real control. A RealProxy over IVSPrinter records
 * every call and is written by reflection into the wrapper's private ocx field; the wrapper's
 * members are then driven and the recorded call strings compared. Events are tested by calling the
 * AxVSPrinterEventMulticaster sink directly, as the control would. A wrapper left without an
 * object is checked to throw.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Proxies;
using System.Windows.Forms;
using AxVSPrinter8Lib;
using VSPrinter8Lib;
using Xunit;

public class AxVSPrinterTests
{
    /// <summary>The control's object as a recorder: each call is kept with its arguments; a property read answers what was set.</summary>
    class Control : RealProxy
    {
        public readonly List<string> Calls = new List<string>();
        readonly Dictionary<string, object> values = new Dictionary<string, object>();

        public Control() : base(typeof(IVSPrinter)) { }

        /// <summary>
        /// Each call is logged as its name and its in-arguments, with Missing.Value written as
        /// "missing". Only a one-argument set_ stores and only a zero-argument get_ reads, so the
        /// indexed set_ExportNavBar(position, pVal) is logged but not kept. A value-type result
        /// that is still null, such as DPI when it was never set, becomes the type's default (short
        /// 0), because the proxy cannot hand back null for a value type.
        /// </summary>
        public override IMessage Invoke(IMessage msg)
        {
            var call = (IMethodCallMessage)msg;
            var method = (MethodInfo)call.MethodBase;
            Calls.Add(call.MethodName + "(" + string.Join(", ", call.InArgs.Select(a => a == Missing.Value ? "missing" : a)) + ")");
            object result = null;
            if (call.MethodName.StartsWith("set_") && call.ArgCount == 1) values[call.MethodName.Substring(4)] = call.InArgs[0];
            else if (call.MethodName.StartsWith("get_") && call.ArgCount == 0) values.TryGetValue(call.MethodName.Substring(4), out result);
            if (result == null && method.ReturnType.IsValueType && method.ReturnType != typeof(void)) result = Activator.CreateInstance(method.ReturnType);
            return new ReturnMessage(result, null, 0, call.LogicalCallContext, call);
        }
    }

    /// <summary>Places the object in the wrapper as AxHost's AttachInterfaces does once the control is created.</summary>
    static Control Attach(AxVSPrinter printer)
    {
        var control = new Control();
        // The test depends on the wrapper keeping its object in a private instance field named
        // ocx, and the test breaks if that name changes.
        typeof(AxVSPrinter).GetField("ocx", BindingFlags.Instance | BindingFlags.NonPublic).SetValue(printer, control.GetTransparentProxy());
        return control;
    }

    [Fact]
    public void PropertiesMethodsAndShortOverloadsForwardToTheControl()
    {
        using (var printer = new AxVSPrinter())
        {
            var control = Attach(printer);
            printer.FontName = "Arial";
            Assert.Equal("Arial", printer.FontName);

            printer.StartDoc();
            printer.TextBox("A paragraph", 1440, 1440, 8640, 720);
            printer.get_RetrieveText(1, 2);
            printer.EndDoc();

            // The five-argument TextBox overload pads its three omitted optional parameters with
            // Missing.Value, and the two-argument get_RetrieveText overload pads its four.
            Assert.Equal(new[] {
                "set_FontName(Arial)", "get_FontName()", "StartDoc()",
                "TextBox(A paragraph, 1440, 1440, 8640, 720, missing, missing, missing)",
                "get_RetrieveText(1, 2, missing, missing, missing, missing)", "EndDoc()" }, control.Calls);
        }
    }

    [Fact]
    public void EventsRaisedThroughTheSinkReachTheHandlersAndTheirAnswersGoBack()
    {
        using (var printer = new AxVSPrinter())
        {
            _IVSPrinterEvents sink = new AxVSPrinterEventMulticaster(printer);
            var seen = new List<string>();
            printer.StartDocEvent += (sender, e) => seen.Add("StartDoc");
            printer.BeforeUserZoom += (sender, e) => { seen.Add("zoom " + e.newZoom); e.newZoom = 150; };

            sink.StartDoc();
            short zoom = 200;
            // The handler reads 200 and sets 150, and the sink writes that value back into the ref
            // argument, so zoom holds 150 afterwards.
            sink.BeforeUserZoom(ref zoom);

            Assert.Equal(new[] { "StartDoc", "zoom 200" }, seen);
            Assert.Equal(150, zoom);
        }
    }

    [Fact]
    public void WithNoObjectAttachedMembersThrowInvalidActiveXState()
    {
        using (var printer = new AxVSPrinter())
        {
            // Attach is not called here, so the wrapper has no object behind it.
            Assert.Throws<AxHost.InvalidActiveXStateException>(() => printer.FontName);
            Assert.Throws<AxHost.InvalidActiveXStateException>(() => printer.get_RetrieveText(1, 2));
        }
    }
}
