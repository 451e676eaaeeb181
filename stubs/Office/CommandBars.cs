// Stand-in for the Office command bars (Microsoft.Office.Core, office.dll): the toolbars of an
// Outlook 2007 explorer, with their combo boxes, buttons and popups.
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace Microsoft.Office.Core
{
    public enum MsoControlType
    {
        msoControlButton = 1,
        msoControlDropdown = 3,
        msoControlPopup = 10
    }

    public enum MsoComboStyle
    {
        msoComboNormal = 0
    }

    public enum MsoButtonStyle
    {
        msoButtonAutomatic = 0,
        msoButtonIcon = 1
    }

    public enum MsoButtonState
    {
        msoButtonUp = 0,
        msoButtonDown = -1
    }

    public enum MsoBarPosition
    {
        msoBarTop = 1
    }

    public enum MsoBarProtection
    {
        msoBarNoVerticalDock = 32
    }

    public delegate void _CommandBarComboBoxEvents_ChangeEventHandler(CommandBarComboBox Ctrl);

    public delegate void _CommandBarButtonEvents_ClickEventHandler(CommandBarButton Ctrl, ref bool CancelDefault);

    public class CommandBars : IEnumerable
    {
        private readonly List<CommandBar> fBars = new List<CommandBar>();

        /// <summary>
        /// Position is ignored here; in Office it sets where the new bar docks.
        /// </summary>
        public CommandBar Add(object Name, object Position)
        {
            CommandBar bar = new CommandBar(fBars) { Name = (string)Name };
            fBars.Add(bar);
            return bar;
        }

        public IEnumerator GetEnumerator()
        {
            return fBars.ToList().GetEnumerator();
        }
    }

    public class CommandBar
    {
        private readonly List<CommandBar> fBars;

        internal CommandBar(List<CommandBar> bars)
        {
            fBars = bars;
        }

        public string Name { get; set; }

        public bool Visible { get; set; }

        public MsoBarProtection Protection { get; set; }

        public CommandBarControls Controls { get; } = new CommandBarControls();

        public void Delete()
        {
            fBars.Remove(this);
        }
    }

    public class CommandBarControls : IEnumerable
    {
        private readonly List<CommandBarControl> fControls = new List<CommandBarControl>();

        /// <summary>
        /// Id, Parameter, Before and Temporary are ignored, and the control is always appended. In
        /// Office, Before inserts the control at that position and Parameter sets the new control's
        /// Parameter.
        /// </summary>
        public CommandBarControl Add(object Type = null, object Id = null, object Parameter = null, object Before = null, object Temporary = null)
        {
            MsoControlType type = Type == null ? MsoControlType.msoControlButton : (MsoControlType)Type;
            CommandBarControl control = type == MsoControlType.msoControlDropdown ? new CommandBarComboBox()
                : type == MsoControlType.msoControlPopup ? new CommandBarPopup() : (CommandBarControl)new CommandBarButton();
            control.fControls = fControls;
            fControls.Add(control);
            return control;
        }

        // A copy, so that a control can be deleted while the controls are walked.
        public IEnumerator GetEnumerator()
        {
            return fControls.ToList().GetEnumerator();
        }
    }

    public class CommandBarControl
    {
        internal List<CommandBarControl> fControls;

        public string Caption { get; set; }

        public string Tag { get; set; }

        public string Parameter { get; set; }

        public bool BeginGroup { get; set; }

        public bool Enabled { get; set; } = true;

        public bool Visible { get; set; } = true;

        public int Width { get; set; }

        public void Delete()
        {
            fControls.Remove(this);
        }
    }

    public class CommandBarComboBox : CommandBarControl
    {
        private readonly List<string> fItems = new List<string>();
        private int fListIndex;

        public event _CommandBarComboBoxEvents_ChangeEventHandler Change;

        public MsoComboStyle Style { get; set; }

        public int DropDownWidth { get; set; }

        public void AddItem(string Text, object Index = null)
        {
            fItems.Insert(Index == null ? fItems.Count : (int)Index - 1, Text);
        }

        public void Clear()
        {
            fItems.Clear();
            fListIndex = 0;
        }

        // 1-based; a user's choice raises Change, setting it from code does not.
        public int ListIndex
        {
            get => fListIndex;
            set => fListIndex = value;
        }

        public string Text => fListIndex > 0 ? fItems[fListIndex - 1] : "";

        public void Choose(int index)
        {
            fListIndex = index;
            Change?.Invoke(this);
        }
    }

    public class CommandBarButton : CommandBarControl
    {
        public event _CommandBarButtonEvents_ClickEventHandler Click;

        public MsoButtonStyle Style { get; set; }

        public MsoButtonState State { get; set; }

        public object Picture { get; set; }

        public void Execute()
        {
            bool cancelDefault = false;
            Click?.Invoke(this, ref cancelDefault);
        }
    }

    public class CommandBarPopup : CommandBarControl
    {
        public CommandBarControls Controls { get; } = new CommandBarControls();
    }
}
