using System.Runtime.Serialization.Formatters;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Resources;

namespace DataDynamics.SharpUI.Panels
{
    #region IPanelPainter

	/// <summary>
	/// This interface is used to draw panel items and scroll buttons
	/// </summary>
	internal interface IPanelPainter
	{
		/// <summary>
		/// draw the background
		/// </summary>
		/// <param name="g">Graphics object for drawing</param>
		/// <param name="rc">rectangle for draw</param>
		/// <param name="s">style</param>
		/// <param name="styleSheet">the styleSheet that the drawing should be based on</param>
		/// <param name="drawState">the drawState</param>
		void DrawBackground(Graphics g, Rectangle rc, string s, UiPanelStyle styleSheet, DrawState drawState);

		/// <summary>
		/// draws an item
		/// </summary>
		/// <param name="g">Graphics object for drawing</param>
		/// <param name="rc">rectangle for draw</param>
		/// <param name="item">the item</param>
		/// <param name="styleSheet">the styleSheet that the drawing should be based on</param>
		/// <param name="drawState">the drawState of the item</param>
		void DrawItems(Graphics g, Rectangle rc, UiItem item, UiPanelStyle styleSheet, DrawState drawState);

		/// <summary>
		/// draws the down scroll button
		/// </summary>
		/// <param name="g">Graphics object for drawing</param>
		/// <param name="rc">rectangle for draw</param>
		/// <param name="styleSheet">the styleSheet that the drawing should be based on</param>
		/// <param name="drawState">the drawState of the button</param>
		void DrawDownScrollButton(Graphics g, Rectangle rc, UiPanelStyle styleSheet, DrawState drawState);

		/// <summary>
		/// draws the up scroll button
		/// </summary>
		/// <param name="g">Graphics object for drawing</param>
		/// <param name="rc">rectangle for draw</param>
		/// <param name="styleSheet">the styleSheet that the drawing should be based on</param>
		/// <param name="drawState">the drawState of the button</param>
		void DrawUpScrollButton(Graphics g, Rectangle rc, UiPanelStyle styleSheet, DrawState drawState);
	}

	#endregion

    #region ITabPagePainter
    
	/// <summary>
	/// This interface is used to draw tabpages and buttons of the tabview
	/// </summary>
	internal interface ITabPagePainter
	{
		/// <summary>
		/// draw the background of the tabview
		/// </summary>
		/// <param name="g">Graphics object for drawing</param>
		/// <param name="rc">rectangle for draw</param>
		/// <param name="s">style</param>
		/// <param name="styleSheet">the styleSheet that the drawing should be based on</param>
		/// <param name="drawState">the drawState of the tabPagesDock</param>
		void DrawBackground(Graphics g,Rectangle rc, string s, UiPanelStyle styleSheet, DrawState drawState);

		/// <summary>
		/// draw a tab page of the tabview
		/// </summary>
		/// <param name="g">Graphics object for drawing</param>
		/// <param name="tabPage">the tabPage</param>
		/// <param name="rc">rectangle for draw</param>
		/// <param name="styleSheet">the styleSheet that the drawing should be based on</param>
		/// <param name="drawState">the drawState of the tabpage</param>
		/// <param name="rcClip">existing clip rectangle</param>
		/// <param name="bmpBack">Bitmap to draw over</param>
		void DrawTabPage(Graphics g,UiTabPage tabPage,Rectangle rc, UiPanelStyle styleSheet, DrawState drawState ,Rectangle rcClip, Bitmap bmpBack);

		/// <summary>
		/// draw the client area of a tab page
		/// </summary>
		/// <param name="g">Graphics object for drawing</param>
		/// <param name="tabPage">the tabPage</param>
		/// <param name="rc">rectangle for draw</param>
		/// <param name="styleSheet">the styleSheet that the drawing shoudl be based on</param>
		/// <param name="drawState">the drawState of the tabpage</param>
		/// <param name="rcClip">existing clip rectangle</param>
		void DrawClientTabPage(Graphics g,UiTabPage tabPage,Rectangle rc, UiPanelStyle styleSheet, DrawState drawState,Rectangle rcClip);

		/// <summary>
		/// draws the close Button of the tabview
		/// </summary>
		/// <param name="g">Graphics object for drawing</param>
		/// <param name="rc">rectangle for draw</param>
		/// <param name="styleSheet">the styleSheet that the drawing should be based on</param>
		/// <param name="drawState">the drawState of the close button</param>
		void DrawCloseButton(Graphics g, Rectangle rc, UiPanelStyle styleSheet, DrawState drawState);

		/// <summary>
		/// draws the first tab button of the tabview
		/// </summary>
		/// <param name="g">Graphics object for drawing</param>
		/// <param name="rc">rectangle for draw</param>
		/// <param name="styleSheet">the styleSheet that the drawing should be based on</param>
		/// <param name="drawState">the drawState of the first tab button</param>
		void DrawFirstButton(Graphics g, Rectangle rc, UiPanelStyle styleSheet, DrawState drawState);

		/// <summary>
		/// draws the previous tab button of the tabview
		/// </summary>
		/// <param name="g">Graphics object for drawing</param>
		/// <param name="rc">rectangle for draw</param>
		/// <param name="styleSheet">the styleSheet that the drawing should be based on</param>
		/// <param name="drawState">the drawState of the previous tab button</param>
		void DrawPreviousButton(Graphics g, Rectangle rc, UiPanelStyle styleSheet, DrawState drawState);
		
		/// <summary>
		/// draws the next tab button of the tabview
		/// </summary>
		/// <param name="g">Graphics object for drawing</param>
		/// <param name="rc">rectangle for draw</param>
		/// <param name="styleSheet">the styleSheet that the drawing should be based on</param>
		/// <param name="drawState">the drawState of the next tab button</param>
		void DrawNextButton(Graphics g, Rectangle rc, UiPanelStyle styleSheet, DrawState drawState);

		/// <summary>
		/// draws the last tab button of the tabview
		/// </summary>
		/// <param name="g">Graphics object for drawing</param>
		/// <param name="rc">rectangle for draw</param>
		/// <param name="styleSheet">the styleSheet that the drawing should be based on</param>
		/// <param name="drawState">the drawState of the last tab button</param>
		void DrawLastButton(Graphics g, Rectangle rc, UiPanelStyle styleSheet, DrawState drawState);

		/// <summary>
		/// draws the more tabs tab button of the tabview
		/// </summary>
		/// <param name="g">Graphics object for drawing</param>
		/// <param name="rc">rectangle for draw</param>
		/// <param name="styleSheet">the styleSheet that the drawing should be based on</param>
		/// <param name="drawState">the drawState of the more tabs button</param>
		void DrawMoreTabsButton(Graphics g, Rectangle rc, UiPanelStyle styleSheet, DrawState drawState);
	}

	#endregion

	#region IBackgroundPainter

	/// <summary>
	/// This interface is used to draw backgrounds
	/// </summary>
	internal interface IBackgroundPainter
	{
		/// <summary>
		/// draw the background
		/// </summary>
		/// <param name="g">Graphics object for drawing</param>
		/// <param name="rc">rectangle for draw</param>
		/// <param name="s">style</param>
		/// <param name="styleSheet">the styleSheet that the drawing should be based on</param>
		/// <param name="drawState">the drawState</param>
		void DrawBackground(Graphics g,Rectangle rc, string s, UiPanelStyle styleSheet, DrawState drawState);
	}

	#endregion

	#region IListBarPainter
	
	/// <summary>
	/// This interface is used to draw list bar groups
	/// </summary>
	internal interface IListBarPainter
	{
		/// <summary>
		/// draw the background
		/// </summary>
		/// <param name="g">Graphics object for drawing</param>
		/// <param name="rc">rectangle for draw</param>
		/// <param name="s">style</param>
		/// <param name="styleSheet">the styleSheet that the drawing should be based on</param>
		/// <param name="drawState">the drawState of the Border</param>
		void DrawBackground(Graphics g,Rectangle rc, string s, UiPanelStyle styleSheet, DrawState drawState);

		/// <summary>
		/// draws a group
		/// </summary>
		/// <param name="g">Graphics object for drawing</param>
		/// <param name="group">the list bar group</param>
		/// <param name="rc">rectangle for draw</param>
		/// <param name="styleSheet">the styleSheet that the drawing should be based on</param>
		/// <param name="drawState">the drawState of the Group</param>
		/// <param name="rcClip">existing clip rectangle</param>
		void DrawGroup(Graphics g, UiListBarGroup group, Rectangle rc, UiPanelStyle styleSheet, DrawState drawState ,Rectangle rcClip);
	}

	#endregion

	#region ITaskBarPainter
	
	/// <summary>
	/// This interface is used to draw task bar groups
	/// </summary>
	internal interface ITaskBarPainter
	{
		/// <summary>
		/// draw the background
		/// </summary>
		/// <param name="g">Graphics object for drawing</param>
		/// <param name="rc">rectangle for draw</param>
		/// <param name="s">style</param>
		/// <param name="styleSheet">the styleSheet that the drawing should be based on</param>
		/// <param name="drawState">the drawState</param>
		void DrawBackground(Graphics g,Rectangle rc, string s, UiPanelStyle styleSheet, DrawState drawState);

		/// <summary>
		/// draws a group
		/// </summary>
		/// <param name="g">Graphics object for drawing</param>
		/// <param name="group">the taskbar group</param>
		/// <param name="rc">rectangle for draw</param>
		/// <param name="styleSheet">the styleSheet that the drawing should be based on</param>
		/// <param name="buttonStyleSheet">styleSheet for groupbuttons of the taskbar</param>
		/// <param name="drawState">the drawState of the group</param>
		/// <param name="rcClip">existing clip rectangle</param>
		void DrawGroup(Graphics g, UiTaskBarGroup group, Rectangle rc, UiPanelStyle styleSheet, UiPanelStyle buttonStyleSheet, DrawState drawState ,Rectangle rcClip);
	}

	#endregion
}
