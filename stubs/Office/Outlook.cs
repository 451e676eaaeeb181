// Stand-in for the Outlook object model (Microsoft.Office.Interop.Outlook): a folder of items,
// the explorer's selection and the open inspectors, whose Word editor holds an item's body.
using System.Collections.Generic;
using System.Linq;

namespace Microsoft.Office.Interop.Outlook
{
    public enum OlObjectClass
    {
        olAppointment = 26,
        olContact = 40,
        olDocument = 41,
        olMail = 43,
        olNote = 44,
        olPost = 45,
        olTask = 48
    }

    public class Application
    {
        public string Version { get; set; } = "14.0.0.0";

        // The folder that the explorer shows; a saved copy joins it.
        public List<MailItem> Items { get; } = new List<MailItem>();

        public Inspectors Inspectors { get; } = new Inspectors();

        public Explorer Explorer { get; set; }

        public Explorer ActiveExplorer()
        {
            return Explorer;
        }

        public Inspector ActiveInspector()
        {
            return Inspectors.LastOrDefault();
        }
    }

    public class Explorer
    {
        public Selection Selection { get; } = new Selection();

        public Core.CommandBars CommandBars { get; } = new Core.CommandBars();
    }

    public class Selection : List<MailItem>
    {
        public new object this[int index] => base[index - 1];
    }

    public class Inspectors : List<Inspector>
    {
        public new Inspector this[int index] => base[index - 1];
    }

    public class Inspector
    {
        public MailItem CurrentItem { get; set; }

        // A Word document, or null for a note.
        public object WordEditor { get; set; }
    }

    // Every item class: mail, post, appointment, contact, task, note and others.
    public class MailItem
    {
        private readonly Application fApplication;

        public MailItem(Application application, OlObjectClass itemClass)
        {
            fApplication = application;
            Class = itemClass;
        }

        public OlObjectClass Class { get; }

        public string Subject { get; set; } = "";

        public string Body { get; set; } = "";

        public MailItem Copy()
        {
            return new MailItem(fApplication, Class) { Subject = Subject, Body = Body };
        }

        public void Save()
        {
            if (!fApplication.Items.Contains(this))
            {
                fApplication.Items.Add(this);
            }
        }

        public void Display()
        {
            if (!fApplication.Inspectors.Any(i => i.CurrentItem == this))
            {
                fApplication.Inspectors.Add(GetInspector);
            }
        }

        // The item's open inspector, or a new one whose editor holds the body with the cursor at
        // its start.
        public Inspector GetInspector
        {
            get
            {
                Inspector open = fApplication.Inspectors.FirstOrDefault(i => i.CurrentItem == this);
                if (open != null)
                {
                    return open;
                }
                Word.Document editor = null;
                if (Class != OlObjectClass.olNote)
                {
                    editor = new Word.Document();
                    editor.Store.Append(Body.Replace("\r\n", "\r") + "\r", new StandIn.CharFormat());
                }
                return new Inspector { CurrentItem = this, WordEditor = editor };
            }
        }
    }
}
