// Stand-in for the Office object model (no host program): the CommandBar toolbars of
// Microsoft.Office.Core and stdole's picture type. Nothing is drawn: bars
// and controls are kept in memory, and Execute raises a button's Click as a user's click does.
using System;
using System.Collections;
using System.Collections.Generic;

namespace Microsoft.Office.Core
{
    public enum MsoControlType
    {
        msoControlButton = 1,
    }

    public enum MsoButtonStyle
    {
        msoButtonCaption = 2,
        msoButtonIconAndCaption = 3,
    }

    /// <summary>The toolbars of one window, found by name (ignoring case) or by 1-based index.</summary>
    public class CommandBars : IEnumerable
    {
        private readonly List<CommandBar> m_lstBars = new List<CommandBar>();

        internal CommandBars(int iStandardWidth)
        {
            Add("Standard", 1, false, false).Width = iStandardWidth;
        }

        /// <summary>Throws ArgumentException when no toolbar has that name or index.</summary>
        public CommandBar this[object Index]
        {
            get
            {
                CommandBar oBar = Index is string ? m_lstBars.Find(b => string.Equals(b.Name, (string)Index, StringComparison.OrdinalIgnoreCase)) : null;
                if (!(Index is string))
                {
                    int i = Convert.ToInt32(Index);
                    oBar = i >= 1 && i <= m_lstBars.Count ? m_lstBars[i - 1] : null;
                }
                if (oBar == null)
                    throw new ArgumentException("There is no toolbar '" + Index + "'.", "Index");
                return oBar;
            }
        }

        /// <summary>Throws ArgumentException when a toolbar of that name exists already.</summary>
        public CommandBar Add(object Name, object Position, object MenuBar, object Temporary)
        {
            string sName = Convert.ToString(Name);
            if (m_lstBars.Exists(b => string.Equals(b.Name, sName, StringComparison.OrdinalIgnoreCase)))
                throw new ArgumentException("A toolbar named '" + sName + "' exists already.", "Name");
            CommandBar oBar = new CommandBar(this, sName);
            m_lstBars.Add(oBar);
            return oBar;
        }

        internal void Remove(CommandBar oBar)
        {
            m_lstBars.Remove(oBar);
        }

        public IEnumerator GetEnumerator()
        {
            return m_lstBars.GetEnumerator();
        }
    }

    public class CommandBar
    {
        private readonly CommandBars m_Owner;

        internal CommandBar(CommandBars oOwner, string sName)
        {
            m_Owner = oOwner;
            Name = sName;
            Controls = new CommandBarControls();
        }

        public string Name { get; }
        public CommandBarControls Controls { get; }
        public int Left { get; set; }
        public int Width { get; set; }
        public int RowIndex { get; set; } = 1;
        public bool Visible { get; set; }

        public void Delete()
        {
            m_Owner.Remove(this);
        }
    }

    /// <summary>The controls of one toolbar, found by caption (ignoring case) or by 1-based index.</summary>
    public class CommandBarControls : IEnumerable
    {
        private readonly List<CommandBarControl> m_lstControls = new List<CommandBarControl>();

        internal CommandBarControls()
        {
        }

        public int Count
        {
            get { return m_lstControls.Count; }
        }

        /// <summary>Throws ArgumentException when no control has that caption or index.</summary>
        public CommandBarControl this[object Index]
        {
            get
            {
                CommandBarControl oControl = Index is string ? m_lstControls.Find(c => string.Equals(c.Caption, (string)Index, StringComparison.OrdinalIgnoreCase)) : null;
                if (!(Index is string))
                {
                    int i = Convert.ToInt32(Index);
                    oControl = i >= 1 && i <= m_lstControls.Count ? m_lstControls[i - 1] : null;
                }
                if (oControl == null)
                    throw new ArgumentException("There is no control '" + Index + "'.", "Index");
                return oControl;
            }
        }

        /// <summary>
        /// Adds a button (the only type made here) before the control at 1-based position Before, or
        /// at the end when Before is missing or past the end. A missing Id gives 1, a custom button.
        /// </summary>
        public CommandBarControl Add(object Type = null, object Id = null, object Parameter = null, object Before = null, object Temporary = null)
        {
            if (Type != null && !(Type is System.Reflection.Missing) && Convert.ToInt32(Type) != (int)MsoControlType.msoControlButton)
                throw new ArgumentException("Only buttons can be added.", "Type");
            CommandBarButton oButton = new CommandBarButton(this);
            if (Id != null && !(Id is System.Reflection.Missing))
                oButton.Id = Convert.ToInt32(Id);
            int iBefore = Before == null || Before is System.Reflection.Missing ? int.MaxValue : Convert.ToInt32(Before);
            m_lstControls.Insert(Math.Max(0, Math.Min(iBefore - 1, m_lstControls.Count)), oButton);
            return oButton;
        }

        internal int IndexOf(CommandBarControl oControl)
        {
            return m_lstControls.IndexOf(oControl) + 1;
        }

        internal void Remove(CommandBarControl oControl)
        {
            m_lstControls.Remove(oControl);
        }

        public IEnumerator GetEnumerator()
        {
            return m_lstControls.GetEnumerator();
        }
    }

    public class CommandBarControl
    {
        private readonly CommandBarControls m_Owner;

        internal CommandBarControl(CommandBarControls oOwner, MsoControlType eType)
        {
            m_Owner = oOwner;
            Type = eType;
        }

        public MsoControlType Type { get; }
        public int Id { get; internal set; } = 1;
        public string Caption { get; set; } = string.Empty;
        public string Tag { get; set; } = string.Empty;
        public bool Visible { get; set; } = true;

        /// <summary>The 1-based position on its toolbar; 0 once deleted.</summary>
        public int Index
        {
            get { return m_Owner.IndexOf(this); }
        }

        public void Delete(object Temporary = null)
        {
            m_Owner.Remove(this);
        }
    }

    public delegate void _CommandBarButtonEvents_ClickEventHandler(CommandBarButton Ctrl, ref bool CancelDefault);

    public class CommandBarButton : CommandBarControl
    {
        internal CommandBarButton(CommandBarControls oOwner) : base(oOwner, MsoControlType.msoControlButton)
        {
        }

        public stdole.IPictureDisp Picture { get; set; }
        public stdole.IPictureDisp Mask { get; set; }
        public MsoButtonStyle Style { get; set; }

        public event _CommandBarButtonEvents_ClickEventHandler Click;

        /// <summary>Clicks the button: raises Click for each handler.</summary>
        public void Execute()
        {
            bool bCancelDefault = false;
            Click?.Invoke(this, ref bCancelDefault);
        }
    }
}

namespace stdole
{
    /// <summary>An OLE picture, as a toolbar button's image and mask; no member of it is called here.</summary>
    public interface IPictureDisp
    {
    }
}
