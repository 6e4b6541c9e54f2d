using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Editor;
using ESRI.ArcGIS.esriSystem;

namespace EditToolbar
{
	/// <summary>
	/// Implements the Singleton Pattern
	/// </summary>
	internal sealed class ToolbarConfigurator
	{
		/// <summary>
		/// Created eagerly when the type loads; the extension reference stays null until SetExt is
		/// called.
		/// </summary>
		private static readonly ToolbarConfigurator instance = new ToolbarConfigurator();
		private DigitalEditingExtension ext;

		// Return a copy of the reference to the ToolbarConfigurator Singleton.
		public static ToolbarConfigurator GetToolbarConfigurator()
		{
			return instance;
		}

		private ToolbarConfigurator()
		{
		}

		public DigitalEditingExtension DEext
		{
			get
			{
				return this.ext;
			}
		}

		/// <summary>
		/// Later calls replace the stored extension, and every caller of DEext sees the new one.
		/// </summary>
		public void SetExt(DigitalEditingExtension newExt)
		{
			this.ext = newExt;
		}
	}//end of class definition
}
