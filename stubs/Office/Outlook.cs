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
        public List<OutlookItem> Items { get; } = new List<OutlookItem>();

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

    public class Selection : List<OutlookItem>
    {
        public new object this[int index] => base[index - 1];
    }

    public class Inspectors : List<Inspector>
    {
        public new Inspector this[int index] => base[index - 1];
    }

    public class Inspector
    {
        public OutlookItem CurrentItem { get; set; }

        // A Word document, or null for a note.
        public object WordEditor { get; set; }
    }

    // Every item class: mail, post, appointment, contact, task, note and others.
    public class OutlookItem
    {
        private readonly Application fApplication;

        public OutlookItem(Application application, OlObjectClass itemClass)
        {
            fApplication = application;
            Class = itemClass;
        }

        public OlObjectClass Class { get; }

        public string Subject { get; set; } = "";

        public string Body { get; set; } = "";

        // A copy of the same item class, subject and body.
        public OutlookItem Copy()
        {
            return (OutlookItem)MemberwiseClone();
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

    // A mail item. Items of the other classes are no mail items, so a cast to MailItem fails for
    // them, as in Outlook.
    public class MailItem : OutlookItem
    {
        public MailItem(Application application) : base(application, OlObjectClass.olMail)
        {
        }
    }
}
