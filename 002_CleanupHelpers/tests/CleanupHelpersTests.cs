/*
 * Tests the unsubscribe helpers, which detach a form or a target object from the handlers and
 * fields that refer to it. The form tests check that a Child linked to an Owner is released from
 * owner.Held and from the Click events that call Count. Handlers that do not belong to the child
 * must stay. The event tests run the same check on a static class and on an object instance, and
 * the last test lists callers that are expected to throw InvalidOperationException.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using Microsoft.VisualStudio.TestTools.UnitTesting;
using Fixtures;

namespace CleanupHelpers.Tests
{
    public static class Globals
    {
        public static EventHandler Changed;
    }

    /// <summary>
    /// Carries an instance delegate field and two component fields, the per-object counterpart of
    /// Globals for the object overload of EventHelpers.Unsubscribe.
    /// </summary>
    public class Holder
    {
        public EventHandler Changed;
        public Component Held, Other;
    }

    [TestClass]
    public class CleanupHelpersTests
    {
        /// <summary>
        /// Tally is static, so it belongs to no form; it counts clicks on handlers that must
        /// survive the unsubscribe.
        /// </summary>
        static int Tallies;
        static void Tally(object sender, EventArgs e) { Tallies++; }

        [TestMethod]
        public void FormUnsubscribeReleasesTheFormFromItsOwnerAndItsControls()
        {
            Owner owner = new Owner();
            Button button = new Button();
            owner.Controls.Add(button);
            button.Click += Tally;
            owner.Click += Tally;
            Child child = new Child(owner);

            FormHelpers.Unsubscribe(child, true);

            Assert.IsNull(owner.Held);
            Child.RaiseClick(owner);
            Child.RaiseClick(button);
            Child.RaiseClick(child.Button);
            // Three clicks are raised: on the owner, on a button the owner holds, and on the
            // child's own button. None may reach Count, while the first two each still add one
            // Tally.
            Assert.AreEqual(0, child.Hits);
            Assert.AreEqual(2, Tallies); // the static handlers that the owner holds stay
        }

        [TestMethod]
        public void FormUnsubscribeWithoutDisposingChangesNothing()
        {
            Owner owner = new Owner();
            Child child = new Child(owner);

            FormHelpers.Unsubscribe(child, false);

            Assert.AreSame(child, owner.Held);
            Child.RaiseClick(owner);
            Child.RaiseClick(child.Button);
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
            holder.Held = target;
            holder.Other = other;

            EventHelpers.Unsubscribe(holder, target);

            CollectionAssert.AreEqual(new Delegate[] { (EventHandler)other.Handle }, holder.Changed.GetInvocationList());
            // Held pointed at the target and is nulled; Other pointed at another object and is
            // left as it was.
            Assert.IsNull(holder.Held);
            Assert.AreSame(other, holder.Other);
        }

        [TestMethod]
        public void WrongCallersThrow()
        {
            Assert.ThrowsExactly<InvalidOperationException>(() => FormHelpers.Unsubscribe(new Child(), true));
            // Passing typeof(Holder), whose delegate is an instance field, a bare Form, or a bare
            // Component as the holder is each expected to throw.
            Assert.ThrowsExactly<InvalidOperationException>(() => EventHelpers.Unsubscribe(typeof(Holder), new Target()));
            Assert.ThrowsExactly<InvalidOperationException>(() => EventHelpers.Unsubscribe(new Form(), new Target()));
            Assert.ThrowsExactly<InvalidOperationException>(() => EventHelpers.Unsubscribe(new Component(), new Target()));
        }
    }
}
