/*
 * Checks how the extension builds and switches its six toolbars from the current loadout. It also
 * checks how preferences are read back, how an older file offers the defaults, and how preferences
 * are saved on quit. Tests start the host with no data files, and preferences come from the folder
 * in XDG_CONFIG_HOME, which WritePrefs fills with a serialized DEPrefs before a start. One test
 * runs the host program as its own process and feeds it commands on standard input.
 */
using System;
using System.Collections;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Serialization;
using ArcMapStandIn;
using Xunit;

namespace EditToolbar.Tests
{
	public class ToolbarTests
	{
		/// <summary>
		/// Captions in loadout order; the go-to test pairs index i here with the i-th go-to
		/// command.
		/// </summary>
		static readonly string[] Names = { "SRITB - Edit Manager", "SRITB - Edit Toolbar", "SRITB - Sketch Toolbar", "SRITB - Topology Toolbar", "SRITB - QC Toolbar", "SRITB - GPS Toolbar" };

		[Fact]
		public void StartBuildsTheSixLoadoutToolbarsWithOnlyEditManagerShown()
		{
			Host.NewHome();
			Session s = Host.Start();
			DEPrefs prefs = ((DigitalEditingExtension)s.App.FindExtensionByName("FENNERIO Digital Edting Toolkit")).GetPreferencesObject();
			ToolbarLoadout loadout = (ToolbarLoadout)prefs.loadouts[prefs.currentToolbarLoadout];

			Assert.Equal(Names.OrderBy(n => n), s.App.Toolbars.Select(b => b.BarCaption).Where(c => c.StartsWith("SRITB")).OrderBy(n => n));
			foreach (string name in Names)
			{
				ArrayList items = (ArrayList)loadout.toolbars[loadout.toolbarNames.IndexOf(name)];
				// Each bar holds its loadout's item IDs in the same order, once
				// esriEditor.TaskControl is left out, since that control is placed apart from the
				// loadout.
				Assert.Equal(items.Cast<ItemDef>().Select(i => i.ID), Host.Bar(s, name).Items.Select(i => i.ItemId).Where(id => id != "esriEditor.TaskControl"));
			}
			Assert.Equal(new[] { "SRITB - Edit Manager" }, Host.Visible(s));
			Assert.True(Host.Bar(s, "SRITB - Edit Manager").DockSide.HasFlag(ESRI.ArcGIS.Framework.esriDockFlags.esriDockLeft));
			// The Editor's task control moved onto the Edit toolbar, and the go-to item of the current toolbar is checked and disabled.
			Assert.NotNull(Host.Bar(s, "SRITB - Edit Toolbar").Find("esriEditor.TaskControl"));
			ESRI.ArcGIS.SystemUI.ICommand gotoManager = s.App.GetCommand("EditToolbar.TEEditManagerCommand", 0);
			Assert.True(gotoManager.Checked);
			Assert.False(gotoManager.Enabled);
			Assert.Empty(DialogWatcher.Messages);
		}

		[Fact]
		public void NextPreviousAndGoToCommandsShowExactlyOneToolbar()
		{
			Host.NewHome();
			Session s = Host.Start();
			s.Run("click EditToolbar.ToolbarSwitchNext");
			Assert.Equal(new[] { "SRITB - Edit Toolbar" }, Host.Visible(s));
			// Previous from the Edit toolbar goes back to Edit Manager, and once more wraps round
			// to the last bar, GPS.
			s.Run("click EditToolbar.ToolbarSwitchPrevious");
			s.Run("click EditToolbar.ToolbarSwitchPrevious");
			Assert.Equal(new[] { "SRITB - GPS Toolbar" }, Host.Visible(s));

			string[] gotos = { "TEEditManagerCommand", "TEEditToolbarCommand", "TESketchCommand", "TETopologyCommand", "TEQCCommand", "TEGPSCommand" };
			for (int i = 0; i < gotos.Length; i++)
			{
				// Another go-to is clicked first so that command i is not already current, and so
				// disabled, when clicked; at i = 5 the index wraps to 0.
				s.Run("click EditToolbar." + gotos[(i + 1) % gotos.Length]);
				s.Run("click EditToolbar." + gotos[i]);
				Assert.Equal(new[] { Names[i] }, Host.Visible(s));
				ESRI.ArcGIS.SystemUI.ICommand current = s.App.GetCommand("EditToolbar." + gotos[i], 0);
				Assert.True(current.Checked && !current.Enabled);
				Assert.Equal(1, gotos.Count(g => s.App.GetCommand("EditToolbar." + g, 0).Checked));
			}
			// The Toolbars menu holds the six go-to commands, all made by ProgID.
			CommandItem menu = Host.Bar(s, "SRITB - Edit Manager").Items.First(i => i.ItemId == "EditToolbar.TEToolbarsMenu");
			Assert.Equal(6, menu.Items.Count(i => i.Command != null && i.Command.Name.StartsWith("DigitalEditing")));
			Assert.Equal("Previous", s.App.GetCommand("EditToolbar.ToolbarSwitchPrevious", 0).Caption);
			Assert.Empty(DialogWatcher.Messages);
		}

		static void WritePrefs(string home, Action<DEPrefs> change)
		{
			// A throwaway home gives a default preferences object rather than one read from home;
			// only then is XDG_CONFIG_HOME pointed at home and the changed object written for the
			// next start to read.
			Host.NewHome();
			DEPrefs prefs = ((DigitalEditingExtension)Host.Start().App.FindExtensionByName("FENNERIO Digital Edting Toolkit")).GetPreferencesObject();
			change(prefs);
			Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", home);
			Directory.CreateDirectory(Path.GetDirectoryName(Host.PrefsFile(home)));
			using (TextWriter w = new StreamWriter(Host.PrefsFile(home)))
				new XmlSerializer(typeof(DEPrefs)).Serialize(w, prefs);
		}

		[Fact]
		public void SavedPreferencesAreReadBackAndAnOlderFileOffersTheDefaults()
		{
			string home = Path.Combine(Path.GetTempPath(), "sritb-" + Guid.NewGuid().ToString("N"));
			WritePrefs(home, p => { p.currentToolbarLoadout = 1; p.PedonPCPath = "/data/pedon.accdb"; });
			Session s = Host.Start();
			DEPrefs read = ((DigitalEditingExtension)s.App.FindExtensionByName("FENNERIO Digital Edting Toolkit")).GetPreferencesObject();
			Assert.Equal("/data/pedon.accdb", read.PedonPCPath);
			Assert.Contains("EditToolbar.SelectableLayersCommand", Host.Bar(s, "SRITB - Edit Manager").Items.Select(i => i.ItemId));
			Assert.Empty(DialogWatcher.Messages);

			// A file from an older version asks whether to take the defaults: No keeps it, Yes replaces it.
			WritePrefs(home, p => { p.currentToolbarLoadout = 1; p.prefFileVersion = "0.0.0.1"; });
			DialogWatcher.Messages.Clear();
			DialogWatcher.Answer = DialogResult.No;
			// A new extension reads the file on its own; answering No keeps loadout 1 from the
			// file.
			Assert.Equal(1, new DigitalEditingExtension().GetPreferencesObject().currentToolbarLoadout);
			Assert.Contains(DialogWatcher.Messages, m => m.Contains("updated your version"));
			DialogWatcher.Answer = DialogResult.Yes;
			Assert.Equal(0, new DigitalEditingExtension().GetPreferencesObject().currentToolbarLoadout);
		}

		[Fact]
		public void TheHostSavesThePreferencesWhenItQuits()
		{
			string home = Host.NewHome();
			string exe = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ArcMap.exe");
			// Runs the built host under mono with redirected standard input and output and its own
			// XDG_CONFIG_HOME.
			ProcessStartInfo start = new ProcessStartInfo("mono", "\"" + exe + "\"") { UseShellExecute = false, RedirectStandardInput = true, RedirectStandardOutput = true };
			start.EnvironmentVariables["XDG_CONFIG_HOME"] = home;
			using (Process host = Process.Start(start))
			{
				host.StandardInput.WriteLine("click EditToolbar.ToolbarSwitchNext");
				host.StandardInput.WriteLine("toolbars");
				// Lines piped at once run one after another: the dialog's change is made before quit.
				host.StandardInput.WriteLine("click EditToolbar.ShowPreferencesDialog");
				host.StandardInput.WriteLine("set ExtensionPreferences comboBoxDock Right");
				host.StandardInput.WriteLine("press ExtensionPreferences buttonOK");
				host.StandardInput.WriteLine("quit");
				// Output is read to the end before waiting, so a full output pipe cannot keep the
				// host from exiting; the wait is capped at 60 seconds.
				string output = host.StandardOutput.ReadToEnd();
				Assert.True(host.WaitForExit(60000));
				Assert.Contains("SRITB - Edit Toolbar [visible", output);
			}
			Assert.True(File.Exists(Host.PrefsFile(home)));
			DEPrefs saved = (DEPrefs)new XmlSerializer(typeof(DEPrefs)).Deserialize(new StringReader(File.ReadAllText(Host.PrefsFile(home))));
			// The saved file holds both loadouts and the dock side chosen in the dialog.
			Assert.Equal(2, saved.loadoutNames.Count);
			Assert.Equal(ESRI.ArcGIS.Framework.esriDockFlags.esriDockRight, saved.dockSide);
		}

		[Fact]
		public void TheInstallerShowsWhyRegistrationFailsAndFailsTheSetup()
		{
			Host.NewHome();
			Host.Start();
			// Registration fails here: Install throws, and the user sees exactly one message.
			Assert.ThrowsAny<Exception>(() => new Installer().Install(new Hashtable()));
			Assert.Single(DialogWatcher.Messages);
		}
	}
}
