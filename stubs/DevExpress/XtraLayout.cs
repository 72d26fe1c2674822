// Stand-in for DevExpress: the layout control, as a panel whose controls keep the places the designer gives them;
// a layout item shows its caption beside its control and shows or hides both.
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.XtraLayout.Utils;

namespace DevExpress.XtraLayout.Utils
{
    public enum LayoutVisibility { Always, Never, OnlyInCustomization, OnlyInRuntime }
}

namespace DevExpress.XtraLayout
{
    public enum SizeConstraintsType { Default, SupportHorzAlignment, Custom }

    public class OptionsCustomizationForm
    {
        public Rectangle? DesignTimeCustomizationFormPositionAndSize { get; set; }
    }

    public class LayoutControl : Panel, ISupportInitialize
    {
        public LayoutControlGroup Root { get; set; }
        public OptionsCustomizationForm OptionsCustomizationForm { get; } = new OptionsCustomizationForm();
        public void BeginInit() { }
        public void EndInit() { }
    }

    public class BaseLayoutItem : Component, ISupportInitialize
    {
        private string text;
        private Size textSize;
        private bool textVisible = true;
        private LayoutVisibility visibility;

        public string Name { get; set; }
        /// <summary>
        /// Location, Size and the size limits move nothing in this stub; each control keeps its own
        /// bounds. DevExpress places each control according to its layout item.
        /// </summary>
        public Point Location { get; set; }
        public Size Size { get; set; }
        public Size MinSize { get; set; }
        public Size MaxSize { get; set; }
        public SizeConstraintsType SizeConstraintsType { get; set; }
        public bool AllowHotTrack { get; set; }
        public string Text { get => text; set { text = value; Update(); } }
        public Size TextSize { get => textSize; set { textSize = value; Update(); } }
        public bool TextVisible { get => textVisible; set { textVisible = value; Update(); } }
        public LayoutVisibility Visibility { get => visibility; set { visibility = value; Update(); } }

        public void BeginInit() { }
        public void EndInit() { }

        protected virtual void Update() { }
    }

    public class LayoutControlItem : BaseLayoutItem
    {
        private Control control;
        private Label label;

        public Control Control { get => control; set { control = value; Update(); } }

        /// <summary>Places the caption at the left of the control and shows both, or hides both.</summary>
        protected override void Update()
        {
            if (control == null) return;
            // Every visibility but Never shows the control, so OnlyInCustomization items appear at
            // runtime here. DevExpress hides those items at runtime.
            bool visible = Visibility != LayoutVisibility.Never;
            control.Visible = visible;
            if (label == null && TextVisible && !string.IsNullOrEmpty(Text) && control.Parent != null)
            {
                label = new Label { AutoSize = true };
                control.Parent.Controls.Add(label);
            }
            if (label == null) return;
            label.Text = Text;
            label.Location = new Point(control.Left - TextSize.Width - 5, control.Top + 3);
            label.Visible = visible && TextVisible;
        }
    }

    public class LayoutControlGroup : BaseLayoutItem
    {
        public List<BaseLayoutItem> Items { get; } = new List<BaseLayoutItem>();
        public DefaultBoolean EnableIndentsWithoutBorders { get; set; }
        public bool GroupBordersVisible { get; set; } = true;
    }

    public class EmptySpaceItem : BaseLayoutItem { }

    public class SimpleSeparator : BaseLayoutItem { }
}
