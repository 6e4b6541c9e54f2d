using ESRI.ArcGIS.ArcMapUI;
using ESRI.ArcGIS.Framework;

namespace EditToolbar
{
	public partial class DigitalEditingExtension
	{
		/// <summary>
		/// ArcMap hands the application in when it starts the extension; the toolbars are fixed up
		/// each time a document is opened or created.
		/// </summary>
		public void Startup(ref object initializationData)
		{
			m_app = (IApplication)initializationData;
			m_doc = (IMxDocument)m_app.Document;
			IDocumentEvents_Event docEvents = (IDocumentEvents_Event)m_doc;
			docEvents.OpenDocument += new IDocumentEvents_OpenDocumentEventHandler(DocumentOpenHandler);
			docEvents.NewDocument += new IDocumentEvents_NewDocumentEventHandler(DocumentOpenHandler);
		}
	}
}
