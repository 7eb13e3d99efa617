/*
 * Tests the cleanup helpers by pointing static fields, collections and form links at an object,
 * calling a helper, and then checking which references and handlers are gone. In the form tests a
 * Child is linked to an Owner, so the owner holds the child in Held and calls Count on its own
 * Click. After cleanup, clicks on the owner and the button must leave Hits at zero. The
 * static-field test fills Globals, whose fields are static and so keep their values between tests.
 * The other tests check which classes are emptied by name, which members Find reports, and that
 * missing input throws InvalidOperationException.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Linq;
using System.Windows.Forms;
using Microsoft.VisualStudio.TestTools.UnitTesting;
using Fixtures;

namespace CleanupHelpers.Tests
{
    /// <summary>
    /// Holds one static field of each kind the static cleanup walks: a delegate, a list, a
    /// hashtable, an array and two component fields, with one of those fields pointing at the
    /// target and one at another object.
    /// </summary>
    public static class Globals
    {
        public static EventHandler Changed;
        public static ArrayList List = new ArrayList();
        public static Hashtable Map = new Hashtable();
        public static object[] Array = new object[1];
        public static Component Held, Other;
    }

    /// <summary>
    /// Starts with one handler and one list item; only this class is named in the product cleanup
    /// test, so it alone must lose them.
    /// </summary>
    public static class Named
    {
        public static EventHandler Changed = delegate { };
        public static ArrayList List = new ArrayList { 1 };
    }

    /// <summary>
    /// Matches Named field for field but is never named, so its handler and item remaining shows
    /// the cleanup stays within the class it is given.
    /// </summary>
    public static class NotNamed
    {
        public static EventHandler Changed = delegate { };
        public static ArrayList List = new ArrayList { 1 };
    }

    /// <summary>
    /// Shared is static and Own is an instance field, so Find with the static-only flag must return
    /// one name and without it both.
    /// </summary>
    public class Members
    {
        public static int Shared;
        public int Own;
    }

    [TestClass]
    public class CleanupHelpersTests
    {
        [TestMethod]
        public void FormCleanupReleasesTheFormFromItsOwnerAndItsControls()
        {
            Owner owner = new Owner();
            Child child = new Child(owner);

            FormHelpers.Cleanup(child, true);

            Assert.IsNull(owner.Held);
            Child.RaiseClick(owner);
            Child.RaiseClick(child.Button);
            // Count is subscribed to both the owner's Click and the button's Click, so zero hits
            // means both subscriptions were removed; with false the same two clicks give 2.
            Assert.AreEqual(0, child.Hits);
            Assert.IsTrue(child.Button.IsDisposed);
            Assert.IsTrue(child.Label.IsDisposed);
        }

        [TestMethod]
        public void FormCleanupWithoutDisposingChangesNothing()
        {
            Owner owner = new Owner();
            Child child = new Child(owner);

            FormHelpers.Cleanup(child, false);

            Assert.AreSame(child, owner.Held);
            Child.RaiseClick(owner);
            Child.RaiseClick(child.Button);
            Assert.AreEqual(2, child.Hits);
            Assert.IsFalse(child.Button.IsDisposed);
        }

        [TestMethod]
        public void StaticCleanupTakesTheTargetOutOfStaticFields()
        {
            Target target = new Target(), other = new Target();
            Globals.Changed = target.Handle;
            Globals.Changed += other.Handle;
            Globals.List.AddRange(new object[] { target, other });
            Globals.Map["target"] = target;
            Globals.Map["other"] = other;
            Globals.Array[0] = target; // an array has a fixed size: it is passed over, not shrunk
            Globals.Held = target;
            Globals.Other = other;

            StaticHelpers.Cleanup(typeof(Globals), target);

            // Of the two handlers only the one bound to other survives, and Held is nulled while
            // Other, which points elsewhere, is kept.
            CollectionAssert.AreEqual(new Delegate[] { (EventHandler)other.Handle }, Globals.Changed.GetInvocationList());
            CollectionAssert.AreEqual(new object[] { other }, Globals.List);
            CollectionAssert.AreEqual(new object[] { "other" }, Globals.Map.Keys);
            Assert.IsNull(Globals.Held);
            Assert.AreSame(other, Globals.Other);
        }

        [TestMethod]
        public void ProductCleanupEmptiesTheNamedClassesOnly()
        {
            ProductHelpers.Cleanup("CleanupHelpers.Tests", "Named");

            Assert.IsNull(Named.Changed);
            Assert.AreEqual(0, Named.List.Count);
            Assert.IsNotNull(NotNamed.Changed);
            Assert.AreEqual(1, NotNamed.List.Count);
        }

        [TestMethod]
        public void FindReturnsInstanceMembersUnlessStaticOnly()
        {
            CollectionAssert.AreEquivalent(new[] { "Shared" }, FindHelpers.Find(typeof(Members), true).Select(m => m.Name).ToArray());
            CollectionAssert.AreEquivalent(new[] { "Shared", "Own" }, FindHelpers.Find(typeof(Members)).Select(m => m.Name).ToArray());
        }

        [TestMethod]
        public void MissingTargetOwnerParentOrProductNameThrows()
        {
            Assert.ThrowsExactly<InvalidOperationException>(() => FormHelpers.Cleanup(null, true));
            // A Child made with the parameterless constructor has no owner, and cleanup with true
            // is expected to throw on it.
            Assert.ThrowsExactly<InvalidOperationException>(() => FormHelpers.Cleanup(new Child(), true));
            Assert.ThrowsExactly<InvalidOperationException>(() => StaticHelpers.Cleanup(null, new object()));
            Assert.ThrowsExactly<InvalidOperationException>(() => StaticHelpers.Cleanup(typeof(Globals), null));
            // An empty namespace string counts as a missing product name.
            Assert.ThrowsExactly<InvalidOperationException>(() => ProductHelpers.Cleanup("", "Named"));
        }
    }
}
