/*
 * Releases a closing form's references. It first cleans and disposes every control in the form's
 * tree. It then walks up through the MDI parent, owner or parent form and removes the form from
 * their fields and event lists.
 */
using System;
using System.Windows.Forms;
using System.ComponentModel;
using System.Reflection;

namespace MemClean
{
    public static class Forms
    {
        private static void Dispose(Component parent, Form target)
        {
            Dispose(parent, target, false);
        }

        private static void Dispose(Component parent, Form target, bool disposing)
        {
            if (parent != null)
            {
                Components.Clean(parent, Members.Find(parent.GetType(), MemberTypes.Field, false), target);
                Components.Clean(parent, target);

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
            foreach (Control control in new System.Collections.ArrayList(controls))
            {
                // Children are handled before their parent, so each control is cleaned and
                // disposed only after everything it contains.
                if (control.Controls != null) DrillDown(control.Controls, target, disposing);

                Dispose(control, target, disposing);
            }
        }

        private static void DrillUp(Form parent, Form target)
        {
            if (parent != null)
            {
                // In an ancestor, the controls are only stripped of references to the target;
                // disposing is false, so they stay alive. The target's own controls are skipped
                // because they were already handled.
                if (!parent.Equals(target)) DrillDown(parent.Controls, target);

                Dispose(parent, target);

                // The first link found is followed, checked in the order MDI parent, owner, parent
                // form.
                if (parent.MdiParent != null) DrillUp(parent.MdiParent, target);
                else
                if (parent.Owner != null) DrillUp(parent.Owner, target);
                else DrillUp(parent.ParentForm, target);
            }
        }

        public static void Clean(Form target, bool disposing)
        {
            // Returns at once when disposing is false.
            if (!disposing) return;

            if (target == null) throw new InvalidOperationException("A valid target must be specified.");

            // With a null target, every delegate and collection in each descendant control is
            // emptied, and the control is then disposed.
            DrillDown(target.Controls, disposing);

            if (target.ParentForm != null || target.Owner != null || target.MdiParent != null) DrillUp(target, target);
        }
    }
}
