/*
 * Paints a UiButton through the native theme, and UpdateButtonDrawer in UiButton picks this
 * renderer for the System flat style. It maps DrawState to a native ButtonState and has XPThemes
 * draw the whole face in rc. It then adds the style's image, a system focus rectangle when the
 * owner has focus, and the text.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

using DataDynamics.Shared;
using DataDynamics.Shared.Native;

using DD=DataDynamics.InternalClasses;

namespace DataDynamics.SharpUI.Input
{
	internal class ThemedButtonDrawer : ITextBackgroundRenderer
	{
        private DD.GDIObjectCache gdi;
        private UiButton _owner = null;
        private XPThemes theme=new XPThemes();

        public ThemedButtonDrawer()
		{
			gdi = ButtonPainter.DefaultGdiCache;
		}

        public ThemedButtonDrawer( UiButton control )
        {
            _owner = control;
            this.gdi= _owner.GDICache;
        }

		#region ITextBackgroundRenderer Members

		public void DrawBackground(Graphics g, Rectangle rc, string s, UiStyle style, DrawState drawState)
		{
			DataDynamics.Shared.Native.NativeMethods.ButtonState state = 
					DataDynamics.Shared.Native.NativeMethods.ButtonState.Normal;

			UiStyleInfo styleInfo = new UiStyleInfo(style);
            Rectangle rcContent = styleInfo.GetContentRectangle(
                Rectangle.Inflate( rc,-2,-2 ));

			// Disabled maps to Inactive, Hot to Highlighted and the pressed Focused state to
			// Pushed. In Normal, an owner that has focus or is the default button gets the Default
			// look; otherwise the state stays Normal.
			switch (drawState)
			{
				case DrawState.Disabled :
					state = DataDynamics.Shared.Native.NativeMethods.ButtonState.Inactive;
					break;
				case DrawState.Hot :
					state = DataDynamics.Shared.Native.NativeMethods.ButtonState.Highlighted;
					break;
				case DrawState.Focused :
					state = DataDynamics.Shared.Native.NativeMethods.ButtonState.Pushed;
					break;
				default:
					if ( _owner!=null )
					{
						if ( _owner.Focused || _owner.IsDefault )
						{
							state = DataDynamics.Shared.Native.NativeMethods.ButtonState.Default;
						}
					}
					break;
			}

            // Without an owner, a zero handle is passed to the theme call.
            IntPtr handle = _owner==null ? IntPtr.Zero : _owner.Handle;
            theme.DrawButton(handle,g,rc,state);

            ContentPainter.DrawImage( g, rcContent, style, -2, gdi );
            // The focus rectangle sits 3 pixels inside the themed face.
            rc.Inflate(-3,-3);

            // Draws the focus rectangle.
			if (_owner!=null && _owner.Focused)
			{
				ControlPaint.DrawFocusRectangle( g, rc );
			}

			if (drawState!=DrawState.Disabled)
			{
				ContentPainter.DrawText(g,_owner,rcContent,s,style);
			}
			else
			{
				ContentPainter.DrawTextFlatOrDisabled(g,_owner,rcContent,s,style,true);
			}
		}
		#endregion
	}
}
