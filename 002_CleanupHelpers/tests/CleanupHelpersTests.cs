using System;
using System.ComponentModel;
using System.Reflection;
using System.Windows.Forms;
using Microsoft.VisualStudio.TestTools.UnitTesting;

namespace CleanupHelpers.Tests
{
    public class Child : Form
    {
        public int Hits;
        public Button Button = new Button();

        public Child()
        {
            Controls.Add(Button);
            Button.Click += Count;
        }

        public void Count(object sender, EventArgs e) { Hits++; }
    }

    public class Owner : Form
    {
        public Form Held;
    }

    public class Target
    {
        public void Handle(object sender, EventArgs e) { }
    }

    public static class Globals
    {
        public static EventHandler Changed;
    }

    public class Holder
    {
        public EventHandler Changed;
    }

    [TestClass]
    public class CleanupHelpersTests
    {
        private static void Click(Control control)
        {
            typeof(Control).GetMethod("OnClick", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(control, new object[] { EventArgs.Empty });
        }

        private static Child ChildOf(Owner owner)
        {
            Child child = new Child { Owner = owner };
            owner.Held = child;
            owner.Click += child.Count;
            return child;
        }

        [TestMethod]
        public void FormUnsubscribeReleasesTheFormFromItsOwnerAndItsControls()
        {
            Owner owner = new Owner();
            Child child = ChildOf(owner);

            FormHelpers.Unsubscribe(child, true);

            Assert.IsNull(owner.Held);
            Click(owner);
            Click(child.Button);
            Assert.AreEqual(0, child.Hits);
        }

        [TestMethod]
        public void FormUnsubscribeWithoutDisposingChangesNothing()
        {
            Owner owner = new Owner();
            Child child = ChildOf(owner);

            FormHelpers.Unsubscribe(child, false);

            Assert.AreSame(child, owner.Held);
            Click(owner);
            Click(child.Button);
            Assert.AreEqual(2, child.Hits);
        }

        [TestMethod]
        public void EventUnsubscribeOnAStaticClassKeepsOthersHandlers()
        {
            Target target = new Target(), other = new Target();
            Globals.Changed = target.Handle;
            Globals.Changed += other.Handle;

            EventHelpers.Unsubscribe(typeof(Globals), target);

            CollectionAssert.AreEqual(new Delegate[] { (EventHandler)other.Handle }, Globals.Changed.GetInvocationList());
        }

        [TestMethod]
        public void EventUnsubscribeOnAnObjectKeepsOthersHandlers()
        {
            Target target = new Target(), other = new Target();
            Holder holder = new Holder();
            holder.Changed = target.Handle;
            holder.Changed += other.Handle;

            EventHelpers.Unsubscribe(holder, target);

            CollectionAssert.AreEqual(new Delegate[] { (EventHandler)other.Handle }, holder.Changed.GetInvocationList());
        }

        [TestMethod]
        public void WrongCallersThrow()
        {
            Assert.ThrowsExactly<InvalidOperationException>(() => FormHelpers.Unsubscribe(new Child(), true));
            Assert.ThrowsExactly<InvalidOperationException>(() => EventHelpers.Unsubscribe(typeof(Holder), new Target()));
            Assert.ThrowsExactly<InvalidOperationException>(() => EventHelpers.Unsubscribe(new Form(), new Target()));
            Assert.ThrowsExactly<InvalidOperationException>(() => EventHelpers.Unsubscribe(new Component(), new Target()));
        }
    }
}
