using System;
using System.Drawing;

namespace DataDynamics.Shared.Design
{
    public partial class UiButtonCtrl
    {
        /// <summary>
        /// Width of the arrow column that Normal and Spin buttons show at the right.
        /// </summary>
        const int ArrowAreaWidth = 13;

        /// <summary>
        /// Splits the client area: the label at the left (LabelWidth wide), the framed button
        /// right of it (outerRect), for Normal and Spin an arrow column at the right of the frame
        /// (prevArea, with nextArea as the upper half in Spin mode, prevArea then the lower half),
        /// and the content inside the frame's border and margin (innerRect). Subclasses place
        /// their parts in OnUpdateLayout.
        /// </summary>
        void UpdateLayout()
        {
            Rectangle client = ClientRectangle;
            int label = Math.Max(0, Math.Min(labelWidth, client.Width));

            labelRect = new Rectangle(client.X, client.Y, label, client.Height);
            outerRect = new Rectangle(client.X + label, client.Y, client.Width - label, client.Height);

            Rectangle body = outerRect;
            if (isActionButton)
            {
                int arrow = Math.Min(ArrowAreaWidth, outerRect.Width);
                int x = outerRect.Right - arrow;
                if (ctrlStyle == ButtonMode.Spin)
                {
                    int upper = outerRect.Height / 2;
                    nextArea = new Rectangle(x, outerRect.Y, arrow, upper);
                    prevArea = new Rectangle(x, outerRect.Y + upper, arrow, outerRect.Height - upper);
                }
                else
                {
                    prevArea = new Rectangle(x, outerRect.Y, arrow, outerRect.Height);
                    nextArea = Rectangle.Empty;
                }
                body.Width -= arrow;
            }
            else
            {
                prevArea = Rectangle.Empty;
                nextArea = Rectangle.Empty;
            }

            innerRect = body;
            if (styleBackground != null)
                innerRect = styleBackground.Info.GetContentRectangle(body);
            if (innerRect.Width < 0) innerRect.Width = 0;
            if (innerRect.Height < 0) innerRect.Height = 0;

            OnUpdateLayout();
        }
    }
}
