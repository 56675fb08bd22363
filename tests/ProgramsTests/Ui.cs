using System;
using System.Diagnostics;
using System.Reflection;
using System.Windows.Forms;
using Xunit;

// The programs' forms share one message loop; their tests run one at a time.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace ProgramsTests
{
	/// <summary>
	/// Reaches the programs' own private fields and handlers, and pumps their messages.
	/// </summary>
	static class Ui
	{
		const BindingFlags Any = BindingFlags.Instance | BindingFlags.Static | BindingFlags.Public | BindingFlags.NonPublic;

		public static T Field<T>(object target, string name)
		{
			return (T)target.GetType().GetField(name, Any).GetValue(target);
		}

		public static object Call(object target, string name, params object[] args)
		{
			return target.GetType().GetMethod(name, Any).Invoke(target, args);
		}

		/// <summary>
		/// Calls an event handler of the form with an empty EventArgs.
		/// </summary>
		public static void Click(object form, string handler)
		{
			Call(form, handler, form, EventArgs.Empty);
		}

		/// <summary>
		/// Pumps messages until the condition holds or the time is up; returns the condition.
		/// </summary>
		public static bool Pump(Func<bool> until, int milliseconds = 3000)
		{
			Stopwatch watch = Stopwatch.StartNew();
			while (!until() && watch.ElapsedMilliseconds < milliseconds)
				Application.DoEvents();
			return until();
		}
	}
}
