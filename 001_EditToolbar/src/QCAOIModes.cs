namespace EditToolbar
{
	/// <summary>
	/// Area of interest used by the quality control tasks.
	/// </summary>
	public enum QCAOIModes : int
	{
		/// <summary>
		/// Each value is compared in OnClick to choose which features are checked.
		/// </summary>
		FullExtent = 0,
		VisibleExtent = 1,
		UserDrawnExtent = 2,
		SelectedFeatures = 3,
	}
}
