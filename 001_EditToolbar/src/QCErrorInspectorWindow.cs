/*
 * Defines the dockable QC error window. It owns the one QCItemList created in the constructor and
 * builds the QCErrorInspector form around it in OnCreate. The form's window handle is reported as
 * the child window, and UserData returns the list, so commands that fetch this window by its ID
 * share the same list.
 */
using System.Runtime.InteropServices;
using System.Windows.Forms;
using ESRI.ArcGIS.SystemUI;
using ESRI.ArcGIS.ADF.CATIDs;
using ESRI.ArcGIS.Framework;

namespace EditToolbar
{
	public class QCErrorInspectorWindow : IDockableWindowDef
	{

        #region COM Registration Function(s)
        [ComRegisterFunction()]
		static void Reg(string regKey) 
		{
			MxDockableWindows.Register(regKey) ;
		}

		[ComUnregisterFunction()]
		static void Unreg(string regKey) 
		{
			MxDockableWindows.Unregister(regKey) ;
		}
        #endregion
	  
        QCErrorInspector inspectorForm;
		int HWND ; 
        QCItemList items;

        public QCErrorInspectorWindow()
		{
            items = new QCItemList();
        }

		#region IDockableWindowDef Members

		public int ChildHWND
		{
			get 
			{				
				return HWND ;
			}
		}

		public void OnCreate(object hook)
		{			
			inspectorForm = new QCErrorInspector(items); 
			// The form's handle is created here, when ArcMap asks for the window.
			HWND = inspectorForm.Handle.ToInt32() ;
		}

		public void OnDestroy()
		{
            inspectorForm.Dispose();
		}

		public string Caption
		{
			get
			{
				return "Quality Control Error Inspector";
			}
		}

		public string Name
		{
			get
			{
				return "QC Error Inspector";
			}
		}

		public object UserData
		{
            get
            {
                return items;
            }
		}
		#endregion
	}
}
