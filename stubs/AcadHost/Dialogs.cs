// Dialogs of the host stand-in: real WinForms windows. While a modal dialog (or a message box) is open,
// input lines starting with "@" act on it; any other line, or the end of input, cancels it.
//   @set NAME=VALUE   text, combo, numeric, check or radio value of the control NAME
//   @check NAME / @uncheck NAME, @select NAME=INDEX, @tab NAME=INDEX, @check TREE=0/2 (a tree node by index path)
//   @click NAME       a button or menu item;  @show  prints the controls;  @close  closes the form
//   @file PATH        answers an open/save file dialog with PATH
//   @msgbox ANSWER    answers a message box (OK, Cancel, Yes, No, Abort, Retry, Ignore); unanswered ones get their first button
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

namespace AcadHost
{
    public static class Dialogs
    {
        static Timer driver;
        static readonly HashSet<Form> handling = new HashSet<Form>();

        static Host H => Host.Current;
        static void Say(string s) => H?.Output.WriteLine(s);

        /// <summary>Starts the timer that drives open dialogs (also those a plug-in shows itself with ShowDialog or MessageBox.Show).</summary>
        internal static void EnsureDriver()
        {
            if (driver != null) return;
            driver = new Timer { Interval = 20 };
            driver.Tick += (s, e) => Tick();
            driver.Start();
        }

        public static DialogResult ShowModal(Form form, IWin32Window owner)
        {
            EnsureDriver();
            Say("[Dialog] " + form.Text + " (" + form.Name + ") opened");
            form.Shown += (s, e) => RaiseActivated(form);
            var r = form.ShowDialog();
            Say("[Dialog] " + form.Text + " closed: " + r);
            return r;
        }

        public static void ShowModeless(Form form, IWin32Window owner)
        {
            EnsureDriver();
            Say("[Dialog] " + form.Text + " (" + form.Name + ") shown");
            form.Show();
            Application.DoEvents();
        }

        /// <summary>A shown dialog gets the focus, as under a window manager (Xvfb has none, so Mono raises no Activated).</summary>
        static void RaiseActivated(Form form) =>
            typeof(Form).GetMethod("OnActivated", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic).Invoke(form, new object[] { EventArgs.Empty });

        /// <summary>The form that "@" lines address: a message box, the top modal form, else the last open form.</summary>
        public static Form Target(bool modalOnly)
        {
            var forms = Application.OpenForms.Cast<Form>().Where(f => f.Visible).ToList();
            var box = forms.LastOrDefault(IsMessageBox);
            if (box != null) return box;
            var modal = forms.LastOrDefault(f => f.Modal);
            if (modal != null || modalOnly) return modal;
            return forms.LastOrDefault();
        }

        static bool IsMessageBox(Form f) => f.GetType().Name == "MessageBoxForm";

        static void Tick()
        {
            if (H == null) return;
            var form = Target(true);
            // A form being answered may open another (a message box, a file dialog's overwrite
            // question, a nested dialog): that one is answered inside, the same form is not. The
            // answer runs after this tick returns, since Mono does not tick a timer again while its
            // Tick runs and a nested window needs the ticks.
            if (form == null || handling.Contains(form)) return;
            handling.Add(form);
            form.BeginInvoke(new Action(() =>
            {
                try { Answer(form); }
                catch (Exception ex) { Say("[Dialog] " + ex.GetType().Name + ": " + ex.Message); }
                finally { handling.Remove(form); }
            }));
        }

        static void Answer(Form form)
        {
            var next = H.PeekLine()?.Trim();
            // A message box takes only an "@msgbox" line; without one it gets its first button.
            if (next != null && next.StartsWith("@") && (!IsMessageBox(form) || next.StartsWith("@msgbox", StringComparison.OrdinalIgnoreCase))) { H.NextLine(); Apply(form, next); return; }
            if (IsMessageBox(form)) { AnswerMessageBox(form, null); return; }
            Say("[Dialog] " + form.Text + ": no more dialog input, cancelled");
            form.DialogResult = DialogResult.Cancel;
            form.Close();
        }

        static string MessageText(Form box)
        {
            var f = box.GetType().GetField("msgbox_text", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic);
            return f?.GetValue(box) as string ?? "";
        }

        static void AnswerMessageBox(Form box, string answer)
        {
            var buttons = AllControls(box).OfType<Button>().ToList();
            var bf = box.GetType().GetField("buttons", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic);
            if (bf?.GetValue(box) is Button[] arr) buttons = arr.Where(b => b != null).ToList();
            var pick = answer == null ? buttons.FirstOrDefault()
                : buttons.FirstOrDefault(b => string.Equals(b.DialogResult.ToString(), answer, StringComparison.OrdinalIgnoreCase) || string.Equals(b.Text.Replace("&", ""), answer, StringComparison.OrdinalIgnoreCase));
            Say("[MessageBox] " + box.Text + ": " + MessageText(box).Replace("\r", "").Replace("\n", " / ") + " -> " + (pick == null ? "Cancel" : pick.DialogResult != DialogResult.None ? pick.DialogResult.ToString() : pick.Text.Replace("&", "")));
            if (pick != null) pick.PerformClick();
            else { box.DialogResult = DialogResult.Cancel; box.Close(); }
        }

        public static IEnumerable<Control> AllControls(Control c)
        {
            foreach (Control x in c.Controls)
            {
                yield return x;
                foreach (var y in AllControls(x)) yield return y;
            }
        }

        static object Find(Form form, string name)
        {
            var c = AllControls(form).FirstOrDefault(x => x.Name == name);
            if (c != null) return c;
            foreach (var ts in AllControls(form).OfType<ToolStrip>().Concat(form.MainMenuStrip != null ? new[] { form.MainMenuStrip } : new ToolStrip[0]))
            {
                var item = Items(ts.Items).FirstOrDefault(i => i.Name == name);
                if (item != null) return item;
            }
            var field = form.GetType().GetField(name, System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.IgnoreCase);
            if (field != null) return field.GetValue(form);
            // VB WithEvents controls are properties.
            return form.GetType().GetProperty(name, System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.IgnoreCase)?.GetValue(form);
        }
        static IEnumerable<ToolStripItem> Items(ToolStripItemCollection items)
        {
            foreach (ToolStripItem i in items)
            {
                yield return i;
                if (i is ToolStripDropDownItem d) foreach (var j in Items(d.DropDownItems)) yield return j;
            }
        }

        /// <summary>Applies one "@" line to a form.</summary>
        public static void Apply(Form form, string line)
        {
            Say(line);
            var body = line.Substring(1).Trim();
            var verb = body.Split(' ')[0].ToLowerInvariant();
            var arg = body.Length > verb.Length ? body.Substring(verb.Length).Trim() : "";
            string name = arg, value = null;
            int eq = arg.IndexOf('=');
            if (eq >= 0) { name = arg.Substring(0, eq).Trim(); value = arg.Substring(eq + 1); }
            if (verb == "msgbox") { if (IsMessageBox(form)) AnswerMessageBox(form, arg); else Say("[Dialog] no message box is open"); return; }
            if (verb == "show") { Show(form); return; }
            if (verb == "close") { form.Close(); return; }
            if (verb == "file") { AnswerFileDialog(form, arg); return; }
            var target = Find(form, name);
            if (target == null) { Say("[Dialog] no control " + name + " on " + form.Name); return; }
            switch (verb)
            {
                case "click":
                    if (target is Button b) b.PerformClick();
                    else if (target is ToolStripItem ti) ti.PerformClick();
                    else if (target is MenuItem mn) mn.PerformClick();
                    else if (target is CheckBox cb) cb.Checked = !cb.Checked;
                    else if (target is RadioButton rb) rb.Checked = true;
                    break;
                case "check": SetChecked(target, true, value); break;
                case "uncheck": SetChecked(target, false, value); break;
                case "select":
                case "tab":
                    int idx = int.Parse(value);
                    if (target is ComboBox co) co.SelectedIndex = idx;
                    else if (target is ListBox lb) lb.SelectedIndex = idx;
                    else if (target is TabControl tc) tc.SelectedIndex = idx;
                    else if (target is ListView lv) { lv.SelectedItems.Clear(); lv.Items[idx].Selected = true; }
                    break;
                case "set":
                    switch (target)
                    {
                        case ComboBox co2:
                            int i2 = co2.FindStringExact(value);
                            if (i2 >= 0) co2.SelectedIndex = i2; else co2.Text = value;
                            break;
                        case NumericUpDown nu: nu.Value = decimal.Parse(value, System.Globalization.CultureInfo.InvariantCulture); break;
                        case CheckBox c2: c2.Checked = bool.Parse(value); break;
                        case RadioButton r2: r2.Checked = bool.Parse(value); break;
                        case Control c3: c3.Text = value; break;
                        case ToolStripItem t3: t3.Text = value; break;
                    }
                    break;
                default: Say("[Dialog] unknown action " + verb); break;
            }
        }

        /// <summary>@file PATH: types PATH into an open/save file dialog's file name box and presses its OK button.</summary>
        static void AnswerFileDialog(Form form, string path)
        {
            var name = AllControls(form).OfType<ComboBox>().FirstOrDefault(c => c.DropDownStyle == ComboBoxStyle.DropDown);
            var ok = AllControls(form).OfType<Button>().FirstOrDefault(b => b.Text == "Open" || b.Text == "Save");
            if (name == null || ok == null) { Say("[Dialog] " + form.Text + " is not a file dialog"); return; }
            name.Text = System.IO.Path.GetFullPath(path);
            ok.PerformClick();
        }

        static void SetChecked(object target, bool on, string value = null)
        {
            if (target is CheckBox cb) cb.Checked = on;
            else if (target is RadioButton rb) rb.Checked = on;
            else if (target is ToolStripMenuItem mi) mi.Checked = on;
            else if (target is TreeView tv)
            {
                var nodes = tv.Nodes; TreeNode node = null;
                foreach (var i in (value ?? "0").Split('/')) { int k = int.Parse(i); node = k < nodes.Count ? nodes[k] : null; if (node == null) break; nodes = node.Nodes; }
                if (node == null) Say("[Dialog] no tree node " + value); else node.Checked = on;
            }
        }

        /// <summary>Prints a form's controls: name, kind and text or value.</summary>
        public static void Show(Form form)
        {
            Say("[Dialog] " + form.Text + " (" + form.Name + ")");
            foreach (var c in AllControls(form))
            {
                string v = c is CheckBox cb ? cb.Checked.ToString() : c is RadioButton rb ? rb.Checked.ToString() : c is ComboBox co ? co.Text + " #" + co.SelectedIndex : c is NumericUpDown nu ? nu.Value.ToString() : c.Text;
                Say("  " + c.Name + " " + c.GetType().Name + (c.Visible ? "" : " (hidden)") + ": " + v);
            }
        }
    }
}
