using System;
using System.Collections;
using System.ComponentModel;
using System.Configuration.Install;
using System.Runtime.InteropServices;

namespace EditToolbar
{
  [System.ComponentModel.RunInstaller(true)]
  public class Installer : System.Configuration.Install.Installer
  {
    /// <summary> 
    /// Required designer variable.
    /// </summary>
    private System.ComponentModel.Container components = null;

    public Installer()
    {
      // This call is required by the Designer.
      InitializeComponent();
    }

    // Override Install, Commit, Rollback and Uninstall as necessary.
    // Call to base method should occur first.
    public override void Install(IDictionary stateSaver)
    {
      System.Runtime.InteropServices.RegistrationServices reg = new RegistrationServices();
      try
      {
        // Call base method first
        base.Install(stateSaver);
        // SetCodeBase records the assembly path so COM can load it from the install folder.
        // Registration runs each class's ComRegisterFunction, which adds it to the ArcMap
        // component categories.
        if (reg.RegisterAssembly(this.GetType().Assembly, System.Runtime.InteropServices.AssemblyRegistrationFlags.SetCodeBase) == false)
          throw new InstallException(
            "COM registration failed.  " +
            "Some or all of the application classes are not properly registered in the ESRI component categories.");
      }
      catch (Exception ex)
      {
        // Failures, including those from base.Install, are shown and then thrown on, so setup
        // fails and rolls back instead of reporting success.
        System.Windows.Forms.MessageBox.Show(ex.Message, "Install Error", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Stop);
        throw;
      }
    }

    public override void Uninstall(IDictionary savedState)
    {
      System.Runtime.InteropServices.RegistrationServices reg = new RegistrationServices();
      try
      {
        // Call base method first
        base.Uninstall(savedState);
        // This runs each class's ComUnregisterFunction, which removes it from the ESRI component
        // categories.
        if (reg.UnregisterAssembly(this.GetType().Assembly) == false)
          throw new InstallException(
            "COM unregistration  failed.  " +
            "Some or all of the application classes were not properly removed from the ESRI component categories.");
      }
      catch (Exception ex)
      {
        System.Windows.Forms.MessageBox.Show(ex.Message, "Uninstall Error", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Stop);
      }
    }

    /// <summary> 
    /// Clean up any resources being used.
    /// </summary>
    protected override void Dispose( bool disposing )
    {
      if( disposing )
      {
        // components is created in InitializeComponent, so it is null only if the constructor did
        // not complete.
        if (components != null) 
        {
          components.Dispose();
        }
      }
      base.Dispose( disposing );
    }

    #region Component Designer generated code
    /// <summary> 
    /// Required method for Designer support - do not modify 
    /// the contents of this method with the code editor.
    /// </summary>
    private void InitializeComponent()
    {
      this.components = new System.ComponentModel.Container();
    }
    #endregion
  }
}
