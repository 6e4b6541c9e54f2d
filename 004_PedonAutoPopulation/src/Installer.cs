using System;
using System.Collections;
using System.Runtime.InteropServices;
using System.ComponentModel;
using System.Configuration.Install;
using System.Windows.Forms;
namespace PedonAutoPopulation
{
	/// <summary>
	/// Installer class to run regasm after install process and passing the install target
	/// as a parameter.
	/// </summary>
	[RunInstaller(true)]
	public class Installer : System.Configuration.Install.Installer
	{
		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		#region Class Constructor / Destructor
		public Installer()
		{
			// This call is required by the Designer.
			InitializeComponent();
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				if (components != null)
					components.Dispose();
			}
			base.Dispose(disposing);
		}
		#endregion

		#region Component Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			components = new System.ComponentModel.Container();
		}
		#endregion

		#region Overridden Class Methods
		/// <summary>
		/// Override the Install Method to run RegAsm after install completes.
		/// </summary>
		/// <param name="stateSaver"></param>
		public override void Install(System.Collections.IDictionary stateSaver)
		{
			// get the assembly path
			System.Runtime.InteropServices.RegistrationServices loRegistrationService = new System.Runtime.InteropServices.RegistrationServices();
			// SetCodeBase records the assembly's install path in the registry, so COM can load it
			// from there without the global assembly cache. Registration also runs the
			// ComRegisterFunction methods that place the classes in the ArcMap categories.
			try
			{
				base.Install(stateSaver);

				//call registration service to complete registration on the assembly
				if (! loRegistrationService.RegisterAssembly(this.GetType().Assembly, AssemblyRegistrationFlags.SetCodeBase))
				{
					throw new InstallException("COM registration failed.  Some or all of the application classes are not properly registered in the ESRI component categories.");
				}
			}
			catch (Exception ex)
			{
				// The exception is shown and then rethrown, so the install fails and is rolled back
				// instead of reporting success with the classes unregistered.
				System.Windows.Forms.MessageBox.Show(ex.Message, "Install Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
				throw;
			}
		}

		/// <summary>
		/// Override the Uninstall Method to run RegAsm after install completes.
		/// This will remove the references to the library stored in the registry
		/// and unregister the com classes from ESRI component categories.
		/// </summary>
		/// <param name="savedState"></param>
		public override void Uninstall(System.Collections.IDictionary savedState)
		{
			// get the assembly path
			System.Runtime.InteropServices.RegistrationServices loRegistrationService = new System.Runtime.InteropServices.RegistrationServices();
			try
			{
				// base.Uninstall runs before unregistering. A failure in either step is shown and
				// not rethrown, so the uninstall still completes.
				base.Uninstall(savedState);

				//call registration service to complete unregistration on the assembly
				if (! loRegistrationService.UnregisterAssembly(this.GetType().Assembly))
				{
					throw new InstallException("COM unregistration  failed.  Some or all of the application classes were not properly removed from the ESRI component categories.");
				}
			}
			catch (Exception ex)
			{
				System.Windows.Forms.MessageBox.Show(ex.Message, "Uninstall Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
			}
		}
		#endregion
	}
}
