using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace PixelAdsBuilder.Tests
{
	/// <summary>
	/// Reaches the program's private parts and answers its modal windows, as a user would.
	/// </summary>
	public static class UI
	{
		public static Form[] OpenForms()
		{
			return Application.OpenForms.Cast<Form>().ToArray();
		}

		public static T Field<T>(object o, string name)
		{
			return (T)o.GetType().GetField(name, BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public).GetValue(o);
		}

		public static object Call(object o, string name, params object[] args)
		{
			return o.GetType().GetMethod(name, BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public).Invoke(o, args);
		}
	}
}
