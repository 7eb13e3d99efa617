using System;
using System.ComponentModel;
using System.Reflection;
using System.Windows.Forms;

// The forms and components that the tests of 001, 002 and 003 clean; 001's and 002's test projects link this file.
namespace Fixtures
{
    /// <summary>
    /// A form with a button and a label; Count counts the clicks that reach it.
    /// </summary>
    public class Child : Form
    {
        public int Hits;
        public Button Button = new Button();
        public Label Label = new Label();

        public Child()
        {
            Controls.Add(Button);
            Controls.Add(Label);
            Button.Click += Count;
        }

        /// <summary>
        /// A child whose owner holds it in a field and calls Count on its own Click.
        /// </summary>
        public Child(Owner owner) : this()
        {
            Owner = owner;
            owner.Held = this;
            owner.Click += Count;
        }

        public void Count(object sender, EventArgs e) { Hits++; }

        public static void RaiseClick(Control control)
        {
            typeof(Control).GetMethod("OnClick", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(control, new object[] { EventArgs.Empty });
        }
    }

    public class Owner : Form
    {
        public Form Held;
    }

    public class Target : Component
    {
        public void Handle(object sender, EventArgs e) { }
    }
}
