/*
 * Carries a picked color together with a flag telling the receiver whether the color drop-down
 * should close. ColorDropDown raises it with the flag false while a color is only previewed and
 * true when a choice is committed; ToString yields the color's own text.
 */
namespace DataDynamics.SharpUI.Input
{
    using System;
    using System.Drawing;
	using System.Windows.Forms;

    using DataDynamics.Shared;

    #region ColorChangedEventArgs
    /// <summary>
    /// ColorChangedEventArgs
    /// </summary>
    /// <seealso cref="ColorDropDown"/>
    internal class ColorChangedEventArgs : EventArgs
    {
        #region Constructor
        public ColorChangedEventArgs(Color color, bool closeWindow) 
        {
            this.mColor = color;
            this.mCloseWindow = closeWindow;
        }
        #endregion
        #region ToString
        public override string ToString() 
        {
            return mColor.ToString();
        }
        #endregion
        #region Properties
        public Color Color
        {
            get {return this.mColor;}
            set {this.mColor = value;}
        }

        /// <summary>
        /// True when the choice is final and the window should close; false for a live preview.
        /// </summary>
        public bool CloseWindow
        {
            get {return this.mCloseWindow;}
            set {this.mCloseWindow = value;}
        }
        #endregion
        #region Private Data
        private Color mColor;
        private bool mCloseWindow = false;
        #endregion
    }
    #endregion
}
