/*
 * Contracts letting a panel expose its style manager, flat style and hosting control, and a
 * designer expose panel styles.
 */
using System.Windows.Forms;
using DataDynamics.Shared;

namespace DataDynamics.SharpUI.Panels
{
	public interface IPanelControl
	{
		UiStyleManager StyleManager
		{
			get;
			set;
		}

		UiFlatStyle FlatStyle
		{
			get;
			set;
		}

		Control Control
		{
			get;
		}
	}

	public interface IStyleDesigner
	{
		UiPanelStylesBase PanelStyles
		{
			get;
		}
	}
}
