using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using ArcMapStandIn;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace EditToolbar.Tests
{
	/// <summary>
	/// Starts the application as the host does, with its own preferences folder.
	/// </summary>
	static class Host
	{
		public static string PrefsFile(string home) => Path.Combine(home, "FENNERIO", "DigitalEditing", "preferences.xml");

		public static string NewHome()
		{
			string home = Path.Combine(Path.GetTempPath(), "sritb-" + Guid.NewGuid().ToString("N"));
			Directory.CreateDirectory(home);
			Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", home);
			return home;
		}

		public static Session Start(params string[] files)
		{
			DialogWatcher.Messages.Clear();
			DialogWatcher.Answer = DialogResult.None;
			return new Session(files);
		}

		public static CommandItem Bar(Session s, string caption) => s.App.Toolbars.Single(b => b.BarCaption == caption);

		public static string[] Visible(Session s) => s.App.Toolbars.Where(b => b.Visible).Select(b => b.BarCaption).ToArray();
	}
}
