using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;

// Helpers for the tests of the Windows Forms demos.
static class Ui
{
	const BindingFlags Any = BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance | BindingFlags.Static;

	// Begins (true) or ends (false) behind the stand-in's licence check; only tests set this flag.
	public static void Licensed(bool granted)
	{
		typeof(MailBee.Global).GetField("licensed", Any).SetValue(null, granted);
	}

	public static T Get<T>(object target, string field)
	{
		return (T)target.GetType().GetField(field, Any).GetValue(target);
	}

	public static object Call(object target, string method, params object[] args)
	{
		try {
			return target.GetType().GetMethod(method, Any).Invoke(target, args);
		} catch (TargetInvocationException e) {
			throw e.InnerException;
		}
	}

	// Calls an event handler as its control does.
	public static void Click(object form, string handler)
	{
		Call(form, handler, null, EventArgs.Empty);
	}

	// Runs the action and answers each modal dialog it opens: with answer's result (OK by default;
	// None leaves the dialog to close itself).
	// Returns the text of each dialog: a message box's message, else the form's title.
	public static List<string> Dialogs(Action action, Func<Form, DialogResult> answer = null)
	{
		List<string> shown = new List<string>();
		Timer timer = new Timer();
		timer.Interval = 50;
		timer.Tick += delegate {
			foreach (Form dialog in Application.OpenForms.Cast<Form>().Where(f => f.Modal).ToList()) {
				FieldInfo message = dialog.GetType().GetField("msgbox_text", Any);
				shown.Add(message != null ? (string)message.GetValue(dialog) : dialog.Text);
				DialogResult result = answer == null ? DialogResult.OK : answer(dialog);
				if (result != DialogResult.None)
					dialog.DialogResult = result;
			}
		};
		timer.Start();
		try {
			action();
		} finally {
			timer.Dispose();
		}
		return shown;
	}
}
