// Stand-in for the Office host programs: loads one add-in as Office and the VSTO runtime do,
// reads its ribbon XML and calls the callbacks that the XML names.
using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using System.Xml.Linq;
using Microsoft.Office.Core;
using Microsoft.Office.Tools;
using Microsoft.VisualStudio.Tools.Applications.Runtime;

namespace OfficeHost
{
    public class Host : IServiceProvider, IRibbonUI
    {
        public static readonly string[] Steps = { "ui", "click", "menu", "pick", "state", "image", "show" };
        private static readonly XNamespace CustomUI = "http://schemas.microsoft.com/office/2006/01/customui";

        // What the host prints: the steps, the dialogs it closes and each InvalidateControl.
        public readonly TextWriter Out;
        // Answers a modal dialog that a command opens; by default the host closes it.
        public Action<Form> Answer;
        public readonly string Kind;
        public readonly object Application;
        private readonly Func<string> fShow;
        public readonly AddInBase AddIn;
        public IRibbonExtensibility Ribbon;
        public XElement UI { get; private set; }
        private XElement fOpenMenu = new XElement("menu");
        private readonly Timer fDialogs = new Timer { Interval = 50 };

        private Host(string kind, object application, Func<string> show, Type addInType, TextWriter output)
        {
            Out = output;
            Kind = kind;
            Application = application;
            fShow = show;
            Factory factory = kind == "word" ? new Microsoft.Office.Tools.Word.ApplicationFactory()
                : kind == "outlook" ? new Microsoft.Office.Tools.Outlook.Factory() : new Factory();
            AddIn = (AddInBase)Activator.CreateInstance(addInType, factory, this);
            fDialogs.Tick += (sender, e) => CloseDialogs();
            fDialogs.Start();
        }

        // Starts the add-in class marked StartupObject on the document, loads its ribbon.
        public static Host Start(Assembly addIn, string kind, string document, TextWriter output = null)
        {
            XElement root = XElement.Parse(document, LoadOptions.PreserveWhitespace);
            Func<string> show;
            object application = kind == "word" ? WordDocument.Load(root, out show)
                : kind == "outlook" ? OutlookDocument.Load(root, out show) : (object)PowerPointDocument.Load(root, out show);
            Host host = new Host(kind, application, show, addIn.GetTypes().First(t => t.IsDefined(typeof(StartupObjectAttribute), false)), output ?? Console.Out);
            host.Call("Initialize");
            host.Call("InitializeDataBindings");
            host.Call("FinishInitialization");
            // Start never calls OnStartup, so the add-in's Startup event is not raised, while the
            // VSTO runtime raises it once the add-in has loaded.
            host.Ribbon = (IRibbonExtensibility)host.Call("RequestService", typeof(IRibbonExtensibility).GUID);
            host.LoadUI(DefaultRibbon(kind));
            return host;
        }

        private static string DefaultRibbon(string kind)
        {
            return kind == "word" ? "Microsoft.Word.Document" : kind == "powerpoint" ? "Microsoft.PowerPoint.Presentation" : "Microsoft.Outlook.Explorer";
        }

        // Runs a step of the add-in's life; one that throws is printed, as Office logs it.
        private object Call(string method, params object[] args)
        {
            try
            {
                return typeof(AddInBase).GetMethod(method, BindingFlags.Instance | BindingFlags.NonPublic).Invoke(AddIn, args);
            }
            catch (TargetInvocationException e)
            {
                Out.WriteLine(method + " threw " + e.InnerException.GetType().Name + ": " + e.InnerException.Message);
                return null;
            }
        }

        public object GetService(Type serviceType)
        {
            return serviceType.IsInstanceOfType(Application) ? Application : null;
        }

        public void InvalidateControl(string ControlID)
        {
            Out.WriteLine("InvalidateControl " + ControlID);
            // Office asks the control again for its label and its enabled state.
            XElement control = UI.Descendants().FirstOrDefault(e => (string)e.Attribute("id") == ControlID);
            Callback((string)control?.Attribute("getLabel"), new Control { Id = ControlID });
            Callback((string)control?.Attribute("getEnabled"), new Control { Id = ControlID });
        }

        private void LoadUI(string ribbonId)
        {
            string xml = Ribbon?.GetCustomUI(ribbonId);
            UI = xml == null ? new XElement(CustomUI + "customUI") : XElement.Parse(xml);
            Callback((string)UI.Attribute("onLoad"), this);
        }

        public void Shutdown()
        {
            if (fDialogs.Enabled)
            {
                fDialogs.Stop();
                Call("OnShutdown");
            }
        }

        // Runs a callback of the ribbon by its name in the XML; one that throws is printed.
        public object Callback(string name, params object[] args)
        {
            if (name == null || Ribbon == null)
            {
                return null;
            }
            try
            {
                // Names are matched without regard to case, as Office's IDispatch calls find them.
                return Ribbon.GetType().GetMethods().First(m => string.Equals(m.Name, name, StringComparison.OrdinalIgnoreCase) && m.GetParameters().Length == args.Length).Invoke(Ribbon, args);
            }
            catch (TargetInvocationException e)
            {
                Out.WriteLine(name + " threw " + e.InnerException.GetType().Name + ": " + e.InnerException.Message);
                return null;
            }
        }

        private class Control : IRibbonControl
        {
            public string Id { get; set; }
        }

        // A control of the ribbon XML, or a toggle button of a dynamic menu's content: first of
        // the menu opened last, as a user picks from the open menu.
        private XElement Find(string id)
        {
            XElement control = UI.Descendants().Concat(fOpenMenu.Descendants()).FirstOrDefault(e => (string)e.Attribute("id") == id);
            foreach (XElement menu in UI.Descendants(CustomUI + "dynamicMenu"))
            {
                if (control == null && Callback((string)menu.Attribute("getContent"), new Control { Id = (string)menu.Attribute("id") }) is string content)
                {
                    control = XElement.Parse(content).Descendants().FirstOrDefault(e => (string)e.Attribute("id") == id);
                }
            }
            if (control == null)
            {
                Out.WriteLine("no control " + id);
            }
            return control;
        }

        public void Run(string step, string id)
        {
            XElement control = step == "ui" || step == "show" ? null : Find(id);
            Control ribbonControl = new Control { Id = id };
            // Office runs no action of a control while its getEnabled says false.
            if ((step == "click" || step == "pick") && false.Equals(Callback((string)control?.Attribute("getEnabled"), ribbonControl)))
            {
                Out.WriteLine(id + " is disabled");
                return;
            }
            switch (step)
            {
                case "ui":
                    LoadUI(id ?? DefaultRibbon(Kind));
                    Out.WriteLine(UI);
                    break;
                case "click":
                    Callback((string)control?.Attribute("onAction"), ribbonControl);
                    break;
                case "pick":
                    // The pressed state passed is always true, while Office passes the toggle's
                    // new state, which is false when the button was already pressed.
                    Callback((string)control?.Attribute("onAction"), ribbonControl, true);
                    break;
                case "menu":
                    Out.WriteLine("label: " + Label(control, ribbonControl));
                    string content = (string)Callback((string)control?.Attribute("getContent"), ribbonControl);
                    fOpenMenu = content == null ? new XElement("menu") : XElement.Parse(content);
                    Out.WriteLine(content);
                    break;
                case "state":
                    Out.WriteLine("label: " + Label(control, ribbonControl));
                    // Without getEnabled a control reports enabled, even where its enabled
                    // attribute is false, which Office would honor; the disabled check for click
                    // and pick above likewise reads only getEnabled.
                    Out.WriteLine("enabled: " + (control?.Attribute("getEnabled") == null ? true : Callback((string)control.Attribute("getEnabled"), ribbonControl)));
                    if (control?.Attribute("getPressed") != null)
                    {
                        Out.WriteLine("pressed: " + Callback((string)control.Attribute("getPressed"), ribbonControl));
                    }
                    break;
                case "image":
                    object image = control?.Attribute("getImage") != null
                        ? Callback((string)control.Attribute("getImage"), ribbonControl)
                        : Callback((string)UI.Attribute("loadImage"), (string)control?.Attribute("image"));
                    Out.WriteLine("image: " + (image == null ? "none" : image.GetType().Name));
                    break;
                case "show":
                    Out.WriteLine(Show());
                    break;
            }
        }

        private string Label(XElement control, Control ribbonControl)
        {
            return control?.Attribute("getLabel") != null ? (string)Callback((string)control.Attribute("getLabel"), ribbonControl) : (string)control?.Attribute("label");
        }

        public string Show()
        {
            return fShow();
        }

        // Prints each modal dialog that is open, then answers or closes it, as a user would.
        private void CloseDialogs()
        {
            foreach (Form form in System.Windows.Forms.Application.OpenForms.Cast<Form>().Where(f => f.Modal).ToList())
            {
                Out.WriteLine("dialog: " + Texts(form));
                if (Answer != null)
                {
                    Answer(form);
                }
                else
                {
                    form.Close();
                }
            }
        }

        // A form's caption, message and the texts of its controls.
        public static string Texts(System.Windows.Forms.Control control)
        {
            object message = control.GetType().GetField("msgbox_text", BindingFlags.Instance | BindingFlags.NonPublic)?.GetValue(control);
            string texts = control.Text + (message == null ? "" : ": " + message);
            if (control is ListBox list)
            {
                texts += string.Concat(list.Items.Cast<object>().Select(item => " | " + item));
            }
            return texts + string.Concat(control.Controls.Cast<System.Windows.Forms.Control>().Select(c => " | " + Texts(c)));
        }
    }
}
