/*
 * Implements a spin button that edits a double held within MinValue and MaxValue and uses Text
 * both as the typing buffer and as the displayed number. The value can change through the up and
 * down buttons or arrow keys by Step, through typed digits parsed with the invariant culture, or
 * back to DefaultValue through Delete or Backspace. Changes made by the user go through
 * NotifyValueChanged, which notifies the style first and then raises ValueChanged. Setting the
 * range or Value directly only clamps and repaints.
 */
using System;
using System.Drawing;
using System.Windows.Forms ;
using System.ComponentModel; 
using System.Globalization;

namespace DataDynamics.Shared.Design
{
	[ToolboxItem(false)]
	public class UiUpDownBtnCtrl : UiButtonCtrl
	{
		#region Fields

		private double _DefaultValue;
		private double _MinValue;
		private double _MaxValue;
		private double _Value;
		private double _Step;

		public event EventHandler ValueChanged;

		#endregion

		#region Constructors

		public UiUpDownBtnCtrl()
		{
			ButtonStyle = ButtonMode.Spin;

			_DefaultValue = 0;
			// ResetValue copies _DefaultValue, so the default must be assigned first; zero also
			// lies inside the 0 to 9999 range set next.
			ResetValue();
			_MinValue = 0;
			_MaxValue =9999;
			_Step=1;
		}

		#endregion

		#region Properties

		public double MinValue
		{
			get
			{
				return _MinValue;
			}

			set
			{
				_MinValue = value;

				// A minimum above the maximum is clamped, not rejected; for example, with max 10,
				// setting min 15 gives min 10, and the value is pulled up to it.
				if( _MinValue > _MaxValue )
					_MinValue = _MaxValue;

				if( _Value < _MinValue )
					_Value = _MinValue;

				Invalidate();
			}
		}

		public double MaxValue
		{
			get
			{
				return _MaxValue;
			}

			set
			{
				_MaxValue = value;

				// A maximum below the minimum is lowered no further than the minimum, and the
				// value is pulled down to the new maximum.
				if( _MaxValue < _MinValue )
					_MaxValue = _MinValue;

				if( _Value > _MaxValue )
					_Value = _MaxValue;

				Invalidate();
			}
		}

		/// <summary>
		/// The default is not clamped; ResetValue copies it as it is.
		/// </summary>
		public double DefaultValue
		{
			get
			{
				return _DefaultValue;
			}

			set
			{
				_DefaultValue = value;
			}

		}

		public double Value
		{
			get
			{
				return _Value;
			}

			set
			{
				// Clamped on assignment; for example, with range 0 to 9999, setting 12000 stores
				// 9999. No ValueChanged is raised here.
				_Value = value;

				if( _Value < _MinValue )
					_Value = _MinValue;

				if( _Value > _MaxValue )
					_Value = _MaxValue;

				Text = GetNumberText();

				Invalidate();
			}
		}

		/// <summary>
		/// Step is not checked; it is used as is by the stepping bounds tests.
		/// </summary>
		public double Step
		{
			get
			{
				return _Step;
			}

			set
			{
				_Step=value;
			}
		}

		#endregion

		protected virtual void OnValueChanged(EventArgs e) 
		{
			if (null != ValueChanged)
				ValueChanged(this,e);
		}

		protected void NotifyValueChanged()
		{
			NotifyStyleChanged();
			OnValueChanged(EventArgs.Empty);
			Invalidate();
		}

		/// <summary>
		/// Returning false for Up, Down and Delete keeps them out of normal input, so they reach
		/// ProcessDialogKey below.
		/// </summary>
		protected override bool IsInputKey(Keys keyData) 
		{
			bool retValue = true;	

			switch(keyData)	
			{								
				case Keys.Up :
				case Keys.Down :
				case Keys.Delete :
					retValue = false;
					break;
				default:
					retValue = base.IsInputKey(keyData);
					break;
			}

			return retValue;
		}
		
		protected override bool ProcessDialogKey(Keys keyData)
		{
			bool retValue = false;

			switch(keyData)
			{
				case(Keys.Down):
					// HandleDownClick and HandleUpClick are inherited; Refresh repaints at once
					// rather than waiting for the next paint.
					HandleDownClick(false);
					Refresh();
					retValue=true;
					break;
				case(Keys.Up):
					HandleUpClick(false);
					Refresh();
					retValue=true;
					break;
				case Keys.Left :
				case Keys.Right :
					retValue=base.ProcessDialogKey(keyData);
					break;
				case Keys.Delete :
					// Delete reverts to DefaultValue and reports it as a change.
					ResetValue();
					retValue=true;
					NotifyValueChanged();
					Refresh();
					break;
				default:
					retValue=base.ProcessDialogKey(keyData);
					break;
			}

			return retValue;
		}
		
		protected override void OnKeyPress(KeyPressEventArgs e)
		{
			// A separator is only appended and not parsed, so "1", ",", "5" builds "1,5", which
			// the next digit's parse reads as 1.5. The key then still falls through to
			// base.OnKeyPress in the final else.
			if( e.KeyChar == '.' || e.KeyChar == ',')
			{
				Text+=e.KeyChar;
				e.Handled=true;
			}

			if( e.KeyChar >= '0' && e.KeyChar <= '9' ) 
			{
				// Each digit appends to Text and then the whole buffer is parsed again.
				Text+=e.KeyChar;
				UpdateEditorValue();
				e.Handled=true;
				NotifyValueChanged();
			}
			else
				if( e.KeyChar == 8 )
			{
				ResetValue();
				NotifyValueChanged();
			}
			else
			{
				base.OnKeyPress (e);
			}
		}

		protected override void ResetValue()
		{
			_Value = _DefaultValue;

			Text=GetNumberText();
		}

		/// <summary>
		/// A spin button has no drop-down part.
		/// </summary>
		protected override Control CreateDropDownControl()
		{
			return null;
		}

		protected override void OnEditedStyleChanged()
		{
			Invalidate();
		}

		protected override void DrawContent(Graphics gr, Drawing dr, Rectangle rcContent, UiStyle style)
		{
			base.DrawContent (gr, dr, rcContent, style);

			// IsPropertySet is inherited; the number is drawn over the base content only when it
			// returns true.
			if( IsPropertySet() )
			{
				string txt = GetNumberText();
				dr.DrawTextItem(gr, style, rcContent, txt);
			}
		}

		protected override void OnUpButtonClick()
		{
			// stepping up clears the typed text
			if( _Value <= _MaxValue - _Step)
			{
				// With the buffer empty, the next typed digit starts a new number; the shown
				// number comes from GetNumberText in DrawContent.
				Text="";
				_Value += _Step;						
				NotifyValueChanged();
			}
		}

		protected override void OnDnButtonClick()
		{
			// stepping down clears the typed text
			if( _Value >= _MinValue + _Step)
			{
				Text="";
				_Value -= _Step;						
				NotifyValueChanged();
			}
		}

		private string GetNumberText()
		{
			string sRetValue="";
			// ToString uses the current culture, so the decimal separator may be a comma;
			// UpdateEditorValue accepts either.
			sRetValue=_Value.ToString();
			return sRetValue;
		}

		private void UpdateEditorValue()
		{
			try
			{
				// because edit form returns , - we need to be sure that it is dot
				var editorText = Text.Replace(',', '.');
				var provider = CultureInfo.InvariantCulture.NumberFormat;
				// Parsed with the invariant culture after the comma swap, so "12,5" and "12.5"
				// both give 12.5.
				_Value = double.Parse(editorText,provider);

				// clipping the number
				if( _Value > _MaxValue )
				{
					_Value = _MaxValue;
					Text=GetNumberText();
				}

				if( _Value < _MinValue )
				{
					_Value = _MinValue;
					Text=GetNumberText();
				}

				// updating the value
				NotifyValueChanged();
				Invalidate();
			}
			catch(ArgumentException)
			{ 
				// Reset to default
				ResetValue();
			}
			catch(FormatException)
			{ 
				// FormatException
				// occurs when the string pass not valid
				// Reset to default
				ResetValue();
			}
			catch(OverflowException)
			{ 
				// OverflowException
				// Reset to default
				ResetValue();
			}
		}
	}
}
