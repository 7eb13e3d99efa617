/*
 * Tests Forms.Clean, Statics.Clean and Products.Clean with the shared fixtures, using generic List
 * and Dictionary fields. Forms.Clean with true must release a Child from its Owner, stop both
 * clicks from reaching Count, and dispose the child's controls. With false it must leave every
 * link in place. A form without an owner is cleaned downwards rather than rejected. The array here
 * has two slots, and cleaning must null the target's slot and keep the other.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using Microsoft.VisualStudio.TestTools.UnitTesting;
using Fixtures;

namespace MemClean.Tests
{
    public static class Globals
    {
        public static EventHandler Changed;
        public static List<object> List = new List<object>();
        public static Dictionary<string, object> Map = new Dictionary<string, object>();
        /// <summary>
        /// Two slots so the test can see one cleared and the other kept after cleaning.
        /// </summary>
        public static object[] Array = new object[2];
        public static Component Held, Other;
    }

    public static class Named
    {
        public static EventHandler Changed = delegate { };
        public static List<object> List = new List<object> { 1 };
    }

    public static class NotNamed
    {
        public static EventHandler Changed = delegate { };
        public static List<object> List = new List<object> { 1 };
    }

    [TestClass]
    public class MemCleanTests
    {
        [TestMethod]
        public void FormsCleanReleasesTheFormFromItsOwnerAndItsControls()
        {
            Owner owner = new Owner();
            Child child = new Child(owner);

            Forms.Clean(child, true);

            Assert.IsNull(owner.Held);
            Child.RaiseClick(owner);
            Child.RaiseClick(child.Button);
            Assert.AreEqual(0, child.Hits);
            Assert.IsTrue(child.Button.IsDisposed);
            Assert.IsTrue(child.Label.IsDisposed);
        }

        [TestMethod]
        public void FormsCleanWithoutDisposingChangesNothing()
        {
            Owner owner = new Owner();
            Child child = new Child(owner);

            Forms.Clean(child, false);

            Assert.AreSame(child, owner.Held);
            Child.RaiseClick(owner);
            Child.RaiseClick(child.Button);
            Assert.AreEqual(2, child.Hits);
            Assert.IsFalse(child.Button.IsDisposed);
        }

        [TestMethod]
        public void FormsCleanOnAFormWithoutOwnerCleansDownwardsOnly()
        {
            Child child = new Child();
            // The child subscribes Count to its own Click, with no owner involved, so after
            // cleaning its button is disposed yet one raised click still adds one hit.
            child.Click += child.Count;

            Forms.Clean(child, true);

            Assert.IsTrue(child.Button.IsDisposed);
            Child.RaiseClick(child);
            Assert.AreEqual(1, child.Hits);
        }

        [TestMethod]
        public void StaticsCleanTakesTheTargetOutOfStaticFields()
        {
            Target target = new Target(), other = new Target();
            Globals.Changed = target.Handle;
            Globals.Changed += other.Handle;
            Globals.List.AddRange(new object[] { target, other });
            Globals.Map["target"] = target;
            Globals.Map["other"] = other;
            Globals.Array[0] = target;
            Globals.Array[1] = other;
            Globals.Held = target;
            Globals.Other = other;

            Statics.Clean(typeof(Globals), target);

            CollectionAssert.AreEqual(new Delegate[] { (EventHandler)other.Handle }, Globals.Changed.GetInvocationList());
            CollectionAssert.AreEqual(new object[] { other }, Globals.List);
            CollectionAssert.AreEqual(new[] { "other" }, new List<string>(Globals.Map.Keys));
            // The array keeps its length: slot 0, which held target, becomes null and slot 1 still
            // holds other.
            CollectionAssert.AreEqual(new object[] { null, other }, Globals.Array);
            Assert.IsNull(Globals.Held);
            Assert.AreSame(other, Globals.Other);
        }

        [TestMethod]
        public void ProductsCleanEmptiesTheNamedClassesOnly()
        {
            // Only the class called Named inside the MemClean.Tests namespace should be emptied:
            // its delegate becomes null and its list empty, while NotNamed keeps both.
            Products.Clean("MemClean.Tests", "Named");

            Assert.IsNull(Named.Changed);
            Assert.AreEqual(0, Named.List.Count);
            Assert.IsNotNull(NotNamed.Changed);
            Assert.AreEqual(1, NotNamed.List.Count);
        }

        [TestMethod]
        public void MissingTargetOwnerOrCompanyNameThrows()
        {
            // A null form, a null type, a null target and an empty namespace each count as missing
            // input; a form without an owner is absent here because the test above shows it is
            // cleaned instead.
            Assert.ThrowsExactly<InvalidOperationException>(() => Forms.Clean(null, true));
            Assert.ThrowsExactly<InvalidOperationException>(() => Statics.Clean(null, new object()));
            Assert.ThrowsExactly<InvalidOperationException>(() => Statics.Clean(typeof(Globals), null));
            Assert.ThrowsExactly<InvalidOperationException>(() => Products.Clean("", "Named"));
        }
    }
}
