using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;

[assembly: Xunit.CollectionBehavior(DisableTestParallelization = true)]

/// <summary>
/// Answers the modal windows (message boxes, dialogs) that a piece of the program opens while it
/// runs, as a user would: each one is handed to the answer, whose result closes it.
/// </summary>
public static class ModalAnswers
{
    /// <summary>
    /// Runs action; every modal form that shows meanwhile goes to answer with its message text,
    /// and answer's DialogResult closes it (None leaves it open). Returns the texts seen.
    /// </summary>
    public static List<string> Run(Action action, Func<Form, string, DialogResult> answer)
    {
        List<string> seen = new List<string>();
        HashSet<Form> forms = new HashSet<Form>();
        HashSet<Form> answered = new HashSet<Form>();
        Timer timer = new Timer { Interval = 50 };
        timer.Tick += (s, e) =>
        {
            // A dialog shown again may not be listed again in OpenForms, and keeps its last result.
            forms.UnionWith(Application.OpenForms.Cast<Form>());
            answered.RemoveWhere(form => !form.Visible);
            foreach (Form form in forms.ToArray())
            {
                if (form.Modal && form.Visible && !answered.Contains(form))
                {
                    string text = Text(form);
                    DialogResult result = answer(form, text);
                    if (result != DialogResult.None)
                    {
                        seen.Add(text);
                        answered.Add(form);
                        form.DialogResult = DialogResult.None;
                        form.DialogResult = result;
                    }
                }
            }
        };
        timer.Start();
        try
        {
            action();
        }
        finally
        {
            timer.Dispose();
        }
        return seen;
    }

    /// <summary>Closes every modal window with OK.</summary>
    public static List<string> Run(Action action)
    {
        return Run(action, (form, text) => DialogResult.OK);
    }

    /// <summary>A message box's message, or another form's caption.</summary>
    public static string Text(Form form)
    {
        FieldInfo message = form.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance);
        return message != null ? (string)message.GetValue(form) : form.Text;
    }

    public static T Field<T>(object owner, string name)
    {
        return (T)owner.GetType().GetField(name, BindingFlags.NonPublic | BindingFlags.Public | BindingFlags.Instance | BindingFlags.Static).GetValue(owner);
    }

    public static void SetField(object owner, string name, object value)
    {
        owner.GetType().GetField(name, BindingFlags.NonPublic | BindingFlags.Public | BindingFlags.Instance | BindingFlags.Static).SetValue(owner, value);
    }

    public static object Call(object owner, string name, params object[] args)
    {
        MethodInfo method = owner.GetType().GetMethods(BindingFlags.NonPublic | BindingFlags.Public | BindingFlags.Instance | BindingFlags.Static)
            .First(m => m.Name == name && m.GetParameters().Length == args.Length);
        try
        {
            return method.Invoke(owner, args);
        }
        catch (TargetInvocationException e)
        {
            System.Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(e.InnerException).Throw();
            throw;
        }
    }

    /// <summary>The controls of a form, at any depth.</summary>
    public static IEnumerable<Control> All(Control parent)
    {
        foreach (Control child in parent.Controls)
        {
            yield return child;
            foreach (Control inner in All(child))
            {
                yield return inner;
            }
        }
    }
}
