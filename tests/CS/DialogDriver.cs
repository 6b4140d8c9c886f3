using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;

/// <summary>
/// Answers a program's dialogs as its user would: a save-file dialog gets the file name and Save
/// (Cancel when the name is null), and a message box is read and closed with its first button.
/// </summary>
sealed class DialogDriver : IDisposable
{
    public readonly List<string> Messages = new List<string>();
    readonly string fileName;
    readonly HashSet<Form> answered = new HashSet<Form>();
    readonly System.Threading.Timer timer;

    public DialogDriver(string fileName)
    {
        this.fileName = fileName;
        timer = new System.Threading.Timer(_ => Look(), null, 300, 300);
    }

    void Look()
    {
        try
        {
            foreach (Form form in Application.OpenForms.Cast<Form>().ToArray())
                if (form.IsHandleCreated && form.Visible && answered.Add(form))
                    form.BeginInvoke((Action)(() => Answer(form)));
        }
        catch (InvalidOperationException)
        {
            // The list of open forms changed while it was read; the next look sees it again.
        }
    }

    void Answer(Form form)
    {
        var buttons = All(form).OfType<Button>().ToList();
        FieldInfo text = form.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance);
        if (text != null)
        {
            lock (Messages) Messages.Add((string)text.GetValue(form));
            buttons.First().PerformClick();
            return;
        }
        if (fileName == null)
        {
            buttons.First(b => b.Text.Replace("&", "") == "Cancel").PerformClick();
            return;
        }
        All(form).OfType<ComboBox>().First(c => c.DropDownStyle == ComboBoxStyle.DropDown).Text = fileName;
        buttons.First(b => b.Text.Replace("&", "") == "Save").PerformClick();
    }

    static IEnumerable<Control> All(Control parent) =>
        parent.Controls.Cast<Control>().SelectMany(c => new[] { c }.Concat(All(c)));

    public void Dispose() => timer.Dispose();
}
