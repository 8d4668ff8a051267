// Stand-in for the Infragistics UltraWin* control suite (Infragistics.Win.Misc): button, label and
// group box on the standard WinForms Button, Label and GroupBox.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Infragistics.Win.Misc
{
    /// <summary>
    /// Imitates the button, label and group box on WinForms controls: an appearance is applied when
    /// set, the button takes its appearance image at creation, and the group box reapplies its
    /// appearance at EndInit.
    /// </summary>
    public enum GroupBoxViewStyle { Default, Office2003, VisualStudio2005 }

    public class UltraButton : Button, ISupportInitialize
    {
        private Infragistics.Win.Appearance appearance = new Infragistics.Win.Appearance();
        public Infragistics.Win.Appearance Appearance { get { return appearance; } set { appearance = value ?? new Infragistics.Win.Appearance(); appearance.ApplyTo(this); } }
        public DefaultableBoolean UseHotTracking { get; set; }
        public Color BackColorInternal { get { return BackColor; } set { BackColor = value; } }
        protected override void OnCreateControl()
        {
            Image img = appearance.ResolveImage(base.ImageList);
            if (img != null) { Image = img; ImageAlign = ContentAlignment.MiddleLeft; TextImageRelation = TextImageRelation.ImageBeforeText; }
            base.OnCreateControl();
        }
        public void BeginInit() { }
        public void EndInit() { }
    }

    public class UltraLabel : Label
    {
        public Color BackColorInternal { get { return BackColor; } set { BackColor = value; } }
    }

    public class UltraGroupBox : GroupBox, ISupportInitialize
    {
        private Infragistics.Win.Appearance appearance = new Infragistics.Win.Appearance();
        private Infragistics.Win.Appearance content = new Infragistics.Win.Appearance();
        public Infragistics.Win.Appearance Appearance { get { return appearance; } set { appearance = value; appearance.ApplyTo(this); } }
        public Infragistics.Win.Appearance ContentAreaAppearance { get { return content; } set { content = value; content.ApplyTo(this); } }
        public Infragistics.Win.Appearance HeaderAppearance { get; set; }
        public GroupBoxViewStyle ViewStyle { get; set; }
        public Color BackColorInternal { get { return BackColor; } set { BackColor = value; } }
        public void BeginInit() { }
        public void EndInit() { appearance.ApplyTo(this); }
    }
}
