// Stand-in for the CAD program's part: opens a model file, loads the add-in, runs one of its commands, prints what the user would see.
using System;
using System.Configuration;
using System.Linq;
using System.Windows.Forms;
using Microsoft.Win32;
using DraveTra.PWSimExtender;
using SolidWorks.Interop.sldworks;
using SolidWorks.Interop.swconst;

static class Program
{
    const int Cookie = 1;

    /// <summary>SolidWorksHost &lt;model file&gt; &lt;command name or callback&gt;</summary>
    [STAThread]
    static int Main(string[] args)
    {
        if (args.Length != 2)
        {
            Console.WriteLine("usage: SolidWorksHost <model file> <command>   (commands: FKM-Nachweis, \"" + SwAddin.licenseMenuItem + "\")");
            return 2;
        }
        // The licence dialog reads the server address from here (LicenseControl: ServerIP).
        Registry.SetValue(@"HKEY_CURRENT_USER\Software\PWLicenseManager\LicenseAdmin", "ServerIP", ConfigurationManager.AppSettings["LicenseServer"]);

        SldWorks swApp = new SldWorks();
        swApp.LoadSimulation();
        int errors = 0, warnings = 0;
        ModelDoc2 doc = swApp.OpenDoc6(args[0], (int)swDocumentTypes_e.swDocPART, 0, "", ref errors, ref warnings);
        Console.WriteLine("Opened " + doc.PathName);

        SwAddin addin = new SwAddin();
        addin.ConnectToSW(swApp, Cookie);
        PrintCommands(swApp);
        // No one sits at this host: each dialog the command opens is printed and closed.
        Timer user = new Timer { Interval = 1000 };
        // A Windows Forms timer raises Tick only while a message loop runs, so these closes happen
        // while a modal dialog opened by the command is pumping messages. The list is copied
        // before the loop because closing a form changes Application.OpenForms.
        user.Tick += (s, e) =>
        {
            foreach (Form dialog in Application.OpenForms.Cast<Form>().Where(f => f.Modal).ToList())
            {
                Console.WriteLine("Dialog " + dialog.GetType().Name + " \"" + dialog.Text + "\" closed");
                dialog.Close();
            }
        };
        user.Start();
        Console.WriteLine("Command: " + args[1]);
        if (!swApp.RunCommand(args[1]))
            Console.WriteLine("No such command.");
        foreach (PropertyManagerPage2 page in swApp.Pages.Where(p => p.Visible))
            PrintPage(page);
        foreach (SolidWorks.Interop.cosworks.CWPlot plot in doc.Model.Plots)
            Console.WriteLine("Result plot " + plot.Name + ": " + plot.FileName + " (" + plot.Values.Length + " nodes)");
        addin.DisconnectFromSW();
        Console.WriteLine("Add-in disconnected.");
        PrintCommands(swApp);
        return 0;
    }

    static void PrintCommands(SldWorks swApp)
    {
        foreach (CommandGroup group in swApp.CommandManagers.Values.SelectMany(m => m.Groups))
            Console.WriteLine("Command group " + group.Title + (group.HasToolbar ? " with toolbar " + group.SmallIconList : "") + ": "
                              + string.Join(", ", group.Items.Select(i => i.Name)));
        foreach (var item in swApp.MenuItems)
            Console.WriteLine("Menu item " + item.Item);
        if (!swApp.CommandManagers.Values.Any(m => m.Groups.Any()) && !swApp.MenuItems.Any())
            Console.WriteLine("No command groups or menu items.");
    }

    static void PrintPage(PropertyManagerPage2 page)
    {
        Console.WriteLine("Page: " + page.Title);
        foreach (PropertyManagerPageGroup group in page.Groups)
        {
            Console.WriteLine("  [" + group.Tab?.Caption + "] " + group.Caption + (group.Checked ? " (checked)" : ""));
            foreach (PropertyManagerPageControl c in group.Controls)
                Console.WriteLine("    " + c.Id + " " + (c.Caption != "" ? c.Caption : c.Tip) + (c.Enabled ? "" : " (disabled)") + ": " + Value(c));
        }
    }

    static string Value(PropertyManagerPageControl c)
    {
        if (c is PropertyManagerPageNumberbox n) return n.Value.ToString();
        if (c is PropertyManagerPageCheckbox b) return b.Checked.ToString();
        if (c is PropertyManagerPageTextbox t) return t.Text;
        if (c is PropertyManagerPageCombobox cb) return cb.CurrentSelection >= 0 && cb.CurrentSelection < cb.Items.Count ? cb.Items[cb.CurrentSelection] : "";
        return "";
    }
}
