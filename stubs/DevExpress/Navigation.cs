// Stand-in for DevExpress.XtraBars.Navigation, which no package registry here serves: a plain WinForms
// accordion with only the members the job dialog calls. Each element shows a header button; a click on it
// shows or hides the element's content container.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace DevExpress.XtraBars.Navigation
{
    public enum ElementStyle
    {
        Group,
        Item
    }

    public class LookAndFeel
    {
        public string SkinName { get; set; }
        public bool UseDefaultLookAndFeel { get; set; }
    }

    public class AppearanceOptions
    {
        public bool UseBackColor { get; set; }
    }

    public class Appearance
    {
        public Color BackColor { get; set; }
        public AppearanceOptions Options { get; } = new AppearanceOptions();
    }

    public class AccordionControlElement
    {
        public event EventHandler Click;

        internal Button Header { get; } = new Button { Dock = DockStyle.Top, Height = 28, TextAlign = ContentAlignment.MiddleLeft };

        public AccordionControlElement()
        {
            Header.Click += (sender, e) =>
            {
                Expanded = !Expanded;
                Click?.Invoke(this, e);
            };
        }

        public string Name { get; set; }
        public ElementStyle Style { get; set; }
        public AccordionContentContainer ContentContainer { get; set; }

        public string Text
        {
            get { return Header.Text; }
            set { Header.Text = value; }
        }

        private bool _expanded;

        public bool Expanded
        {
            get { return _expanded; }
            set
            {
                _expanded = value;
                if (ContentContainer != null)
                {
                    ContentContainer.Visible = value;
                }
            }
        }
    }

    public class AccordionContentContainer : Panel
    {
        public Appearance Appearance { get; } = new Appearance();

        protected override void OnCreateControl()
        {
            if (Appearance.Options.UseBackColor)
            {
                BackColor = Appearance.BackColor;
            }
            base.OnCreateControl();
        }
    }

    public class AccordionControl : Panel, ISupportInitialize
    {
        public List<AccordionControlElement> Elements { get; } = new List<AccordionControlElement>();
        public LookAndFeel LookAndFeel { get; } = new LookAndFeel();

        public AccordionControl()
        {
            AutoScroll = true;
        }

        public void BeginInit()
        {
        }

        /// <summary>
        /// Docks the headers and containers from the top in element order; the last control added
        /// docks first, so they are added in reverse.
        /// </summary>
        public void EndInit()
        {
            for (int i = Elements.Count - 1; i >= 0; i--)
            {
                var element = Elements[i];
                if (element.ContentContainer != null)
                {
                    element.ContentContainer.Dock = DockStyle.Top;
                    element.ContentContainer.Visible = element.Expanded;
                    Controls.Add(element.ContentContainer);
                }
                Controls.Add(element.Header);
            }
        }
    }
}
