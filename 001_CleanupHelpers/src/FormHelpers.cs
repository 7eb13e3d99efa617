/*
 * Detaches a closing form from the rest of a Windows Forms application by reflection. Cleanup
 * first tears down the form's nested controls completely. It then walks from the form up through
 * its MDI parent, owner or parent form, removing from each form and its controls any handler or
 * field that refers to the closing form.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using System.Reflection;

namespace CleanupHelpers
{
    public static class FormHelpers
    {
        private static void Dispose(Component parent, Form target)
        {
            Dispose(parent, target, false);
        }

        /// <summary>
        /// Cleans the component's fields and its own event list against target, then disposes it
        /// only when disposing is true; a null target strips every handler.
        /// </summary>
        private static void Dispose(Component parent, Form target, bool disposing)
        {
            if (parent != null)
            {
                ComponentHelpers.Cleanup(parent, FindHelpers.Find(parent.GetType(), MemberTypes.Field, false), target);
                ComponentHelpers.Cleanup(parent, target);
                if (disposing && parent != null)
                {
                    parent.Dispose();
                    parent = null;
                }
            }
        }

        private static void DrillDown(Control.ControlCollection controls, bool disposing)
        {
            DrillDown(controls, null, disposing);
        }

        private static void DrillDown(Control.ControlCollection controls, Form target)
        {
            DrillDown(controls, target, false);
        }

        private static void DrillDown(Control.ControlCollection controls, Form target, bool disposing)
        {
            // A copy is walked: disposing a control takes it out of the live collection.
            foreach (Control c in new System.Collections.ArrayList(controls))
            {
                if (c.Controls != null)
                    DrillDown(c.Controls, target, disposing);
                Dispose(c, target, disposing);
            }
        }

        private static void DrillUp(Form parent, Form target)
        {
            if (parent != null)
            {
                if (!parent.Equals(target))
                    DrillDown(parent.Controls, target);
                Dispose(parent, target);

                if (parent.MdiParent != null)
                    DrillUp(parent.MdiParent, target);
                else if (parent.Owner != null)
                    DrillUp(parent.Owner, target);
                else
                    DrillUp(parent.ParentForm, target);
            }
        }

        /// <summary>
        /// Does nothing unless disposing. Child controls are handled with a null target, so each is
        /// wiped and disposed, deepest first. The form itself and its ancestors are handled with
        /// the form as target and are not disposed.
        /// </summary>
        public static void Cleanup(Form target, bool disposing)
        {
            if (!disposing)
                return;

            if (target == null)
                throw new InvalidOperationException("A valid target must be specified.");

            if (target.ParentForm == null && target.Owner == null && target.MdiParent == null)
                throw new InvalidOperationException("The target Form used with Unhook must possess an owner or parent.");

            DrillDown(target.Controls, disposing);
            DrillUp(target, target);
        }
    }
}
