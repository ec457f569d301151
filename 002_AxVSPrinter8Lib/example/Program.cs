// Example: a form that hosts the VSPrinter control and prints one paragraph, as a caller would.
// The control gets its ActiveX object when its window is created. Mono has no ActiveX (its AxHost
// creates no window), so there the form is not shown, the control never gets its object, and its
// members throw AxHost.InvalidActiveXStateException: the example reports that.
using System;
using System.Windows.Forms;
using AxVSPrinter8Lib;

static class Program
{
    [STAThread]
    static void Main()
    {
        using (var form = new Form { Text = "VSPrinter example" })
        using (var printer = new AxVSPrinter { Dock = DockStyle.Fill })
        {
            form.Controls.Add(printer);
            if (Type.GetType("Mono.Runtime") == null) form.Show();
            try
            {
                printer.StartDoc();
                printer.TextBox("A paragraph printed by the example.", 1440, 1440, 8640, 720);
                printer.EndDoc();
                Console.WriteLine("Printed one paragraph.");
            }
            catch (AxHost.InvalidActiveXStateException ex)
            {
                Console.WriteLine("The VSPrinter control has no ActiveX object: " + ex.Message);
            }
        }
    }
}
