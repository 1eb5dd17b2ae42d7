using System;
using System.Drawing;
using System.Windows.Forms;


namespace IEC61850_IED_Configurator
{
	/// <summary>
	/// Places a restored main form so that both its top-left and bottom-right corners fall inside a
	/// monitor's working area, resizing it to the working area when moving alone can't do that.
	/// </summary>
	public class cApplicationPositioning
	{
		/// <summary>
		/// Static method that decides where the main programm form should be positioned. If an initial
		/// size for the form is provided then this is applied to the form. If an initial position for
		/// the form is provided then this position is used as the position to which to compare the
		/// possible monitors on which to put the form at in terms of visability. If no initial position
		/// is provided then the current position of the form is used as the basis for comparison. If a
		/// monitor, to put the form on, is found then the form is simply put in that position. If no
		/// monitor, to put the form on, is found then the application is placed on the primary monitor. 
		/// </summary>
		/// <param name="mainForm">Form that's position we are deciding upon</param>
		/// <param name="initialFormSize">Initial form size to try to apply to this form</param>
		/// <param name="initialLocation">Position at which we want to initially place this form</param>
		public static void PositionApplication(ref Form mainForm, ref Size initialFormSize, ref Point initialLocation)
		{
			// If an initial form size has been provided then apply it to the form
			if (initialFormSize != new Size())
			{
				// An empty Size (0,0) means no stored size, so the form keeps its current size.
				mainForm.Size = initialFormSize;
			}

			// Determine where to compare for visible coordinates. If an initial position has been provided for
			// the form then use that as a basis of comparison else use the current position of the form as that basis
            Point topLeft;
			// Point (0,0) is treated as "no stored location", so a form really saved at the origin
			// is measured from its current location instead.
			if (initialLocation != new Point())
                topLeft = initialLocation;
			else
                topLeft = mainForm.Location;

            // Get the coordinates of the form's bottom right corner given the current top left position and form size
            Point bottomRight = GetBottomRightPosition(ref topLeft, ref mainForm);

            // Get the current screen monitor for the initial position
            Screen monitorTopLeft = GetScreenFromPoint(ref topLeft);

            // Get the current screen monitor for the bottom right corner
            Screen monitorBottomRight = GetScreenFromPoint(ref bottomRight);

			// If both top-left and bottom-right corners are visible on a screen monitor then
			// we simply apply the form to position that was either provided or currently in the form
            if (monitorBottomRight != null & monitorTopLeft != null)
            {
                // Both corners sit inside some working area, possibly on two different monitors,
                // so the location is kept unchanged.
                mainForm.Location = topLeft;
            }

			// If left corner is visible but bottom right corner is not then we need to manipulate the position
			// of the form such that the top-left and bottom-right corners of the form are both visible
            else if (monitorTopLeft != null)
            {
                // Only the top-left is visible: the form is pulled left and up by the overhang.
                // For example, a working area from 0 to 1920 and a bottom-right X of 2000 moves
                // the left edge back by 80.
                int newXTopLeft = topLeft.X;
                int newYTopLeft = topLeft.Y;
                if (bottomRight.X > (monitorTopLeft.WorkingArea.Left + monitorTopLeft.WorkingArea.Width))
                {
                    // Bottom-right corner is beyond the right edge of the monitor so we move the form to the left
                    newXTopLeft -= (bottomRight.X - (monitorTopLeft.WorkingArea.Left + monitorTopLeft.WorkingArea.Width));
                }
                if (bottomRight.Y > (monitorTopLeft.WorkingArea.Top + monitorTopLeft.WorkingArea.Height))
                {
                    // Bottom-right corner is below the bottom edge of the monitor so we move the form up
                    newYTopLeft -= (bottomRight.Y - (monitorTopLeft.WorkingArea.Top + monitorTopLeft.WorkingArea.Height));
                }

                Point newTopLeft = new Point(newXTopLeft, newYTopLeft);
                mainForm.Location = newTopLeft;

                // Get the revised new bottom-right corner point in order to do a last sense check
                // to see if the form will fit on the screen. The bottom-right point was used to determine if the form
                // can fit on a different monitor but of the same size as the current screen monitor.
                // If we had calculated a bottom-right point on another monitor then the repositioning will have resulted
                // in a corresponding erroneous monitor position for this point.
                // To take account of this an additional sense check will be made during the next procedural step.
                Point newBottomRight = GetBottomRightPosition(ref newTopLeft, ref mainForm);
				// Moving left or up can push the top-left off the monitor when the form is larger
				// than the working area; the checks below clamp that corner and stretch the form
				// to the full working-area width or height.
				if (!(IsPointOnScreen(ref newTopLeft, ref monitorTopLeft) & IsPointOnScreen(ref newBottomRight, ref monitorTopLeft)))
				{
                    // Handle the situation where we are positioning the App on a different size monitor to the one it was originally
                    // on when it was last closed. The problem is that when a new positon is calculated it is using a bottom-right
                    // position point that is the same as the previous monitor the from was on. For example, if the last monitor that the
                    // for was displayed on was smaller than the current monitor that it is being displayed on then it is possible to
                    // compare position of top-left and bottom-right points in terms of size that are not valid. This is because, after
                    // the new monitor is determined, the x- and y-coordinates of the top-left point are compared to the origin points
                    // of the monitor. The bottom-right coordinates are not though! Thereby situations can occur where the new top-left
                    // coordinates are still, in terms of size, not on the new monitor.

                    // Double-check this scenario and at the same time and if necessary make the application fill a complete screen.
					if (newTopLeft.X < monitorTopLeft.WorkingArea.Left)
					{
						// Clamping X to the left edge and widening the form to the full width
						// makes it fit exactly across.
						newTopLeft.X = monitorTopLeft.WorkingArea.Left;
                        mainForm.Width = monitorTopLeft.WorkingArea.Width;
					}
					if (newTopLeft.Y < monitorTopLeft.WorkingArea.Top)
					{
						newTopLeft.Y = monitorTopLeft.WorkingArea.Top;
                        mainForm.Height = monitorTopLeft.WorkingArea.Height;
					}
                    mainForm.Location = newTopLeft;
				}
			}

			// If right corner is visible but left corner is not then we need to manipulate the position
			// of the form such that the top-left and bottom-right corners of the form are both visible
			else if (monitorBottomRight != null)
			{
                // Only the bottom-right is visible, so the monitor holding it is taken as the
                // target. Each axis either pulls back an overhang on the right or bottom, or
                // clamps a left or top edge that lies off-screen.
                int newXTopLeft = topLeft.X;
                int newYTopLeft = topLeft.Y;
                if (bottomRight.X > (monitorBottomRight.WorkingArea.Left + monitorBottomRight.WorkingArea.Width))
                {
                    // Bottom-right corner is beyond the right edge of the monitor so we move the form to the left
                    newXTopLeft -= (bottomRight.X - (monitorBottomRight.WorkingArea.Left + monitorBottomRight.WorkingArea.Width));
                }
				else if (topLeft.X < monitorBottomRight.WorkingArea.Left)
				{
					// Top-left corner is beyond the left hand border so correct this
					newXTopLeft = monitorBottomRight.WorkingArea.Left;
				}
                if (bottomRight.Y > (monitorBottomRight.WorkingArea.Top + monitorBottomRight.WorkingArea.Height))
                {
                    // Bottom-right corner is below the bottom edge of the monitor so we move the form up
                    newYTopLeft -= (bottomRight.Y - (monitorBottomRight.WorkingArea.Top + monitorBottomRight.WorkingArea.Height));
                }
				else if (topLeft.Y < monitorBottomRight.WorkingArea.Top)
				{
					// Top-left corner is above top edge so correct this
					newYTopLeft = monitorBottomRight.WorkingArea.Top;
				}

                Point newTopLeft = new Point(newXTopLeft, newYTopLeft);
                mainForm.Location = newTopLeft;

                // Get the revised new bottom-right corner point in order to do a last sense check
                // to see if the form will fit on the screen. The bottom-right point was used to determine if the form
                // can fit on a different monitor but of the same size as the current screen monitor.
                // If we had calculated a bottom-right point on another monitor then the repositioning will have resulted
                // in a corresponding erroneous monitor position for this point.
                // To take account of this an additional sense check will be made during the next procedural step.
                Point newBottomRight = GetBottomRightPosition(ref newTopLeft, ref mainForm);
                // After the move the far corner may still overhang when the form is wider or
                // taller than this working area; in that case the form is snapped to the edge and
                // sized to the full span on that axis.
                if (!(IsPointOnScreen(ref newTopLeft, ref monitorBottomRight) & IsPointOnScreen(ref newBottomRight, ref monitorBottomRight)))
                {
                    // Handle the situation where we are positioning the App on a different size monitor to the one it was originally
                    // on when it was last closed. The problem is that when a new positon is calculated it is using a bottom-right
                    // position point that is the same as the previous monitor the from was on. For example, if the last monitor that the
                    // for was displayed on was smaller than the current monitor that it is being displayed on then it is possible to
                    // compare position of top-left and bottom-right points in terms of size that are not valid. This is because, after
                    // the new monitor is determined, the x- and y-coordinates of the top-left point are compared to the origin points
                    // of the monitor. The bottom-right coordinates are not though! Thereby situations can occur where the new top-left
                    // coordinates are still, in terms of size, not on the new monitor.

                    // Double-check this scenario and at the same time and if necessary make the application fill a complete screen.
                    if (newBottomRight.X > monitorBottomRight.WorkingArea.Left + monitorBottomRight.WorkingArea.Width)
                    {
                        newTopLeft.X = monitorBottomRight.WorkingArea.Left;
                        mainForm.Width = monitorBottomRight.WorkingArea.Width;
                    }
                    if (newBottomRight.Y > monitorBottomRight.WorkingArea.Top + monitorBottomRight.WorkingArea.Height)
                    {
                        newTopLeft.Y = monitorBottomRight.WorkingArea.Top;
                        mainForm.Height = monitorBottomRight.WorkingArea.Height;
                    }
                    mainForm.Location = newTopLeft;
				}
			}

			// If neither top-left or bottom right corners are visible we need to decide where to place the app
			// In this situation we simply position the app on the primary monitor
			else
			{
                // Neither corner lies on any monitor, for example when the monitor it last used is
                // gone, so the form falls back to the primary working area's top-left.
                Screen monitor = Screen.PrimaryScreen;
                Point newTopLeft = new Point(monitor.WorkingArea.Left, monitor.WorkingArea.Top);
                mainForm.Location = newTopLeft;

                // Check if form is spanning the whole screen only when first put onto that primary
                // screen. Just to very sure see that the whole of the form is shown on the screen
                // at hand
                Point newBottomRight = GetBottomRightPosition(ref newTopLeft, ref mainForm);
                // The form is larger than the primary working area, so it is made to fill that
                // area exactly.
                if (!(IsPointOnScreen(ref newTopLeft, ref monitor) & IsPointOnScreen(ref newBottomRight, ref monitor)))
                {
                    // Make the application fill the whole screen and in so doing remove
                    // any parts of the form that wasn't visible
                    SetAppToFillScreen(ref monitor, ref mainForm);
                }
            }
		}

        /// <summary>
        /// Static function that finds the monitor whose working area holds the point
        /// </summary>
        /// <param name="p">Point</param>
        /// <returns>The monitor holding the point, or null if the point is not within any monitor's working area</returns>
        private static Screen GetScreenFromPoint(ref Point p)
        {
            // Screen.FromPoint always returns a monitor, the nearest one when none holds the
            // point. The checks below turn that into null when the point lies outside its working
            // area.
            Screen monitor = Screen.FromPoint(p);

            int screenLeft = monitor.WorkingArea.Left;
            int screenRight = screenLeft + monitor.WorkingArea.Width;
            int screenTop = monitor.WorkingArea.Top;
            int screenBottom = screenTop + monitor.WorkingArea.Height;
            var onWidth = default(bool);
            var onHeight = default(bool);
            // Right and bottom edges are inclusive, so a point exactly at Left+Width still counts
            // as on screen. This allows a form's bottom-right corner to touch the edge.
            if (p.X >= screenLeft & p.X <= screenRight)
            {
                onWidth = true;
            }
            if (p.Y >= screenTop & p.Y <= screenBottom)
            {
                onHeight = true;
            }
            if (!onWidth | !onHeight)
            {
                monitor = null;
            }

            return monitor;
        }

        /// <summary>
        /// Static function to make the application fill the screen if it has gone over the monitor size.
        /// This will be needed in the case where one monitor is small compared to another one and the App is off
        /// the display screen
        /// </summary>
        /// <param name="monitor">Monitor</param>
        /// <param name="mainForm">The form that we are positioning</param>
        private static void SetAppToFillScreen(ref Screen monitor, ref Form mainForm)
        {
            mainForm.Location = new Point(monitor.WorkingArea.Left, monitor.WorkingArea.Top);
            mainForm.Size = new Size(monitor.WorkingArea.Width, monitor.WorkingArea.Height);
        }

        /// <summary>
        /// Static function sees if the provided position is on the current monitor
        /// </summary>
        /// <param name="p">Position that we are checking</param>
        /// <param name="monitor">Monitor that we are checking the position against</param>
        /// <returns>True if the position is within the monitor's working area</returns>
        private static bool IsPointOnScreen(ref Point p, ref Screen monitor)
        {
            if (!(p.X >= monitor.WorkingArea.Left & p.X <= monitor.WorkingArea.Left + monitor.WorkingArea.Width))
                return false;

            if (!(p.Y >= monitor.WorkingArea.Top & p.Y <= monitor.WorkingArea.Top + monitor.WorkingArea.Height))
                return false;

            return true;
        }

		/// <summary>
		/// Given the top-left coordinate of a form and the dimensions of that form this function calculates the bottom-right coordinate
		/// </summary>
		/// <param name="topLeft">Top-left point of the form</param>
		/// <param name="mainForm">The form in question</param>
		/// <returns>The bottom-right point of the form</returns>
        private static Point GetBottomRightPosition(ref Point topLeft, ref Form mainForm)
        {
            // The form's own Width and Height are used, so any size change made before this call
            // is included.
            return new Point(topLeft.X + mainForm.Width, topLeft.Y + mainForm.Height);
        }
	}
}
