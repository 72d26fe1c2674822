// Stand-in for DevExpress: bar items and the ribbon, as a tool strip of buttons that raise ItemClick.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Utils;

namespace DevExpress.XtraBars
{
    public enum BarItemLinkAlignment { Default, Left, Right }

    public enum BarItemVisibility { Always, Never, OnlyInCustomizing, OnlyInRuntime }

    public delegate void ItemClickEventHandler(object sender, ItemClickEventArgs e);

    public class BarItemLink
    {
        public BarItemLink(BarItem item) { Item = item; }
        public BarItem Item { get; }
    }

    public class ItemClickEventArgs : EventArgs
    {
        public ItemClickEventArgs(BarItem item, BarItemLink link) { Item = item; Link = link; }
        public BarItem Item { get; }
        public BarItemLink Link { get; }
    }

    public class BarItem : Component
    {
        private bool enabled = true;
        private BarItemVisibility visibility;

        public string Caption { get; set; }
        public int Id { get; set; }
        public string Name { get; set; }
        public bool Enabled { get => enabled; set { enabled = value; Changed?.Invoke(); } }
        public BarItemVisibility Visibility { get => visibility; set { visibility = value; Changed?.Invoke(); } }
        internal event Action Changed;
        public ImageOptions ImageOptions { get; } = new ImageOptions();
        public BarItemLinkAlignment Alignment { get; set; }
        public event ItemClickEventHandler ItemClick;

        public void PerformClick() => ItemClick?.Invoke(this, new ItemClickEventArgs(this, new BarItemLink(this)));
    }

    public class BarButtonItem : BarItem { }

    public class BarStaticItem : BarItem { }

    public class BarEditItem : BarItem
    {
        public int EditWidth { get; set; }
    }
}

namespace DevExpress.XtraBars.Ribbon
{
    public class RibbonForm : Form
    {
        public RibbonForm() { IconOptions = new FormIconOptions(this); }

        public FormIconOptions IconOptions { get; }

        public class FormIconOptions
        {
            private readonly Form form;
            internal FormIconOptions(Form form) { this.form = form; }
            public Icon Icon { get => form.Icon; set { if (value != null) form.Icon = value; } }
        }
    }

    public class RibbonPageGroup : Component
    {
        private bool visible = true;

        public bool Visible { get => visible; set { visible = value; Changed?.Invoke(); } }
        internal event Action Changed;
        public string Name { get; set; }
        public string Text { get; set; }
        public RibbonItemLinks ItemLinks { get; } = new RibbonItemLinks();
    }

    public class RibbonItemLinks : List<BarItemLink>
    {
        public BarItemLink Add(BarItem item)
        {
            var link = new BarItemLink(item);
            base.Add(link);
            return link;
        }
    }

    public class RibbonPage : Component
    {
        public string Name { get; set; }
        public string Text { get; set; }
        public List<RibbonPageGroup> Groups { get; } = new List<RibbonPageGroup>();
    }

    public class RibbonQuickAccessToolbar
    {
        public bool ShowCustomizeItem { get; set; }
    }

    /// <summary>The ribbon: one row of buttons, a button per item of the pages' groups.</summary>
    public class RibbonControl : Panel, ISupportInitialize
    {
        private readonly ToolStrip strip = new ToolStrip { Dock = DockStyle.Fill, GripStyle = ToolStripGripStyle.Hidden };

        public RibbonControl()
        {
            Dock = DockStyle.Top;
            Height = 60;
            Controls.Add(strip);
        }

        public ImageOptions ApplicationButtonImageOptions { get; } = new ImageOptions();
        public BarItem ExpandCollapseItem { get; } = new BarButtonItem();
        public List<BarItem> Items { get; } = new List<BarItem>();
        public int MaxItemId { get; set; }
        public List<RibbonPage> Pages { get; } = new List<RibbonPage>();
        public BarEditItem SearchEditItem { get; } = new BarEditItem();
        public RibbonQuickAccessToolbar Toolbar { get; } = new RibbonQuickAccessToolbar();

        public void BeginInit() { }

        /// <summary>Lays out the buttons of every page group, in order.</summary>
        public void EndInit()
        {
            // Only groups and links present when EndInit runs get buttons, and all pages' groups
            // share one row; the DevExpress ribbon shows pages as tabs and follows links added
            // later.
            strip.Items.Clear();
            foreach (RibbonPageGroup group in Pages.SelectMany(p => p.Groups))
            {
                var separator = new ToolStripSeparator { Visible = strip.Items.Count > 0 };
                strip.Items.Add(separator);
                foreach (BarItemLink link in group.ItemLinks)
                {
                    BarItem item = link.Item;
                    // Buttons show only the caption and not the ImageOptions images, unlike
                    // DevExpress bar items.
                    var button = new ToolStripButton(item.Caption) { Name = item.Name };
                    Action show = () =>
                    {
                        button.Enabled = item.Enabled;
                        button.Visible = group.Visible && item.Visibility != BarItemVisibility.Never;
                    };
                    show();
                    item.Changed += show;
                    group.Changed += show;
                    button.Click += (s, e) => item.PerformClick();
                    strip.Items.Add(button);
                }
            }
        }
    }
}
