/*
 * Carries the zero-based index of a list item whose check state is changing and the check value it
 * will take. The index is fixed at construction, while NewValue stays writable.
 */
namespace DataDynamics.SharpUI.Input
{
    using System;
    using System.ComponentModel;

    [Description("Provides data for the ItemCheck event.")]
    public class UiItemCheckEventArgs : EventArgs
	{
        /// <summary>
        /// Holds -1 only until the constructor overwrites it.
        /// </summary>
        private int index = -1;
        private bool newValue = false;

        [Description("Initializes a new instance of the UiItemCheckEventArgs class.")]
        public UiItemCheckEventArgs(int index, bool newValue)
		{
			this.index = index;
			this.NewValue = newValue;
		}

        [Description("Gets or sets a value indicating whether to set the check box for the item to be checked or unchecked.")]
        public bool NewValue
		{
			get { return newValue; }
			set { newValue = value; }
		}

        [Description("Gets the zero-based index of the item to change.")]
        public int Index
		{
			get { return index; }
		}
	}
}
