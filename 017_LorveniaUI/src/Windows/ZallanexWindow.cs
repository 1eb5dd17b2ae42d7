/*
 * Provides a borderless, transparent base window that handles dragging and edge resizing itself.
 * Moving the mouse over a 5-unit band along any edge shows a sizing cursor, and a left press there
 * sends a system command so the native window performs the resize. Maximize and Restore turn the
 * custom resize on and off and switch between the maximized state and bounds saved in four fields.
 * A window-procedure hook, attached once the native handle exists, blocks system move commands
 * while the window is maximized.
 */
using System;
using System.Windows;
using System.Windows.Input;
using System.Runtime.InteropServices;
using System.Windows.Interop;
using System.Windows.Media;

namespace Lorvenia.UI.Windows
{
    public class ZallanexWindow : Window
    {
        /// <summary>
        /// Snapshot of the normal bounds, written by SaveWindowPosition and read back only by
        /// Restore.
        /// </summary>
        private double windowWidth;
        private double windowHeight;
        private double windowTop;
        private double windowLeft;

        #region Pinvoke and Constants

        /// <summary>
        /// WndProc compares SC_MOVE against the masked wParam, and WM_SYSCOMMAND is both the
        /// message WndProc filters and the one StartWindowResize sends.
        /// </summary>
        private const int SC_MOVE = 0xF010;
        internal const int WM_SYSCOMMAND = 0x112;

        [DllImport("User32.dll", CharSet = CharSet.Auto)]
        private static extern IntPtr SendMessage(IntPtr hWnd, int msg, IntPtr wParam, IntPtr lParam);

        #endregion

        #region Properties

        public bool IsMaximalized
        {
            get { return WindowState == WindowState.Maximized; }
        }

        private bool allowResize = true;

        /// <summary>
        /// Gates both the cursor feedback and the click-to-resize handling; Maximize clears it and
        /// Restore sets it again.
        /// </summary>
        public bool AllowResize
        {
            get => allowResize;
            set => allowResize = value;
        }

        #endregion

        #region Constructors

        public ZallanexWindow()
        {
            // WPF accepts AllowsTransparency only with WindowStyle.None and only before the window
            // is shown, which is why both are set in the constructor.
            WindowStyle = WindowStyle.None;
            AllowsTransparency = true;
            Background = Brushes.Transparent;
            // Runs before any derived constructor, so this snapshot holds the initial bounds, and
            // a Restore before any Maximize returns to those values.
            SaveWindowPosition();
            // The native handle only exists from SourceInitialized onward, so hooking the window
            // procedure has to wait for this event.
            SourceInitialized += LockWindowIfMaximalized;
        }

        #endregion

        #region Methods

        /// <summary>
        /// Manage the Drag and Drop of the window
        /// </summary>
        /// <param name="sender"><see cref="object"/>(Rectangle)</param>
        /// <param name="e"><see cref="MouseButtonEventArgs"/></param>
        public void ZallanexWindowMouseDown(object sender, MouseButtonEventArgs e)
        {
            // DragMove throws unless the left button is down, and any exception it raises is
            // discarded, so the window stays where it is.
            try
            {
                if (e.ButtonState == MouseButtonState.Pressed && e.ChangedButton == MouseButton.Left)
                {
                    DragMove();
                }
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Desactives the mouse focus on MessageBox when it is show from an other window.
        /// </summary>
        /// <param name="sender"><see cref="object"/>(Grid)</param>
        /// <param name="e"><see cref="MouseButtonEventArgs"/></param>
        public void UIElement_OnMouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            // Marking the event handled keeps ancestor elements' MouseLeftButtonDown handlers from
            // running for this click.
            e.Handled = true;
        }
        

        #endregion

        #region Window resize on window without caption bar

        protected override void OnPreviewMouseLeftButtonDown(MouseButtonEventArgs e)
        {
            if (AllowResize)
            {
                // The preview event tunnels down before child controls see the click, so a press
                // on the border band starts a native resize and is marked handled first.
                ResizeOperation operation = HitTestResizeOperation(e.GetPosition(this));
                if (operation != ResizeOperation.None)
                {
                    StartWindowResize(this, operation);
                    e.Handled = true;
                }

            }

            base.OnPreviewMouseLeftButtonDown(e);
        }

        protected override void OnPreviewMouseMove(MouseEventArgs e)
        {
            if (AllowResize)
            {
                // The cursor is updated only while neither button is held, so the sizing cursor
                // stays fixed during a drag or resize.
                if (e.LeftButton != MouseButtonState.Pressed && e.RightButton != MouseButtonState.Pressed)
                {
                    switch (HitTestResizeOperation(e.GetPosition(this)))
                    {
                        case ResizeOperation.West:
                        case ResizeOperation.East:
                            if (Cursor != Cursors.SizeWE)
                            {
                                Cursor = Cursors.SizeWE;
                                CoerceValue(CursorProperty);
                            }

                            e.Handled = true;
                            break;

                        case ResizeOperation.NorthWest:
                        case ResizeOperation.SouthEast:
                            if (Cursor != Cursors.SizeNWSE)
                            {
                                Cursor = Cursors.SizeNWSE;
                                CoerceValue(CursorProperty);
                            }

                            e.Handled = true;
                            break;

                        case ResizeOperation.North:
                        case ResizeOperation.South:
                            if (Cursor != Cursors.SizeNS)
                            {
                                Cursor = Cursors.SizeNS;
                                CoerceValue(CursorProperty);
                            }

                            e.Handled = true;
                            break;

                        case ResizeOperation.NorthEast:
                        case ResizeOperation.SouthWest:
                            if (Cursor != Cursors.SizeNESW)
                            {
                                Cursor = Cursors.SizeNESW;
                                CoerceValue(CursorProperty);
                            }

                            e.Handled = true;
                            break;

                        // Inside the client area the cursor is cleared and the event is left
                        // unhandled, so children can set their own cursor.
                        default:
                            if (Cursor != null)
                            {
                                Cursor = null;
                                CoerceValue(CursorProperty);
                            }
                            break;
                    }
                }
            }
            else if (Cursor != null)
            {
                // Resizing is off, for example after Maximize, so any sizing cursor left over is
                // cleared.
                Cursor = null;
                CoerceValue(CursorProperty);
            }
            base.OnPreviewMouseMove(e);
        }

        /// <summary>
        /// StartWindowResize passes these values unchanged as the wParam of WM_SYSCOMMAND, and the
        /// one caller here skips None.
        /// </summary>
        internal enum ResizeOperation
        {
            None = 0xF000,
            West = 0xF001,
            East = 0xF002,
            North = 0xF003,
            NorthWest = 0xF004,
            NorthEast = 0xF005,
            South = 0xF006,
            SouthWest = 0xF007,
            SouthEast = 0xF008
        }

        /// <summary>
        /// Tests a point in window coordinates against a 5-unit band on each edge, checking corners
        /// first. With Width 800 and Height 600, (2, 598) gives SouthWest, (798, 300) gives East,
        /// (400, 2) gives North and (400, 300) gives None.
        /// </summary>
        private ResizeOperation HitTestResizeOperation(Point position)
        {
            if (position.X < 5)
            {
                if (position.Y < 5)
                {
                    return ResizeOperation.NorthWest;
                }

                // The position is measured from the top-left corner, so the far edges match within
                // 5 units on either side of Height and Width.
                if (Math.Abs(position.Y - Height) < 5)
                {
                    return ResizeOperation.SouthWest;
                }

                return ResizeOperation.West;
            }

            if (position.Y < 5)
            {
                if (Math.Abs(position.X - Width) < 5)
                {
                    return ResizeOperation.NorthEast;
                }

                return ResizeOperation.North;
            }

            if (Math.Abs(position.X - Width) < 5)
            {
                if (Math.Abs(position.Y - Height) < 5)
                {
                    return ResizeOperation.SouthEast;
                }

                return ResizeOperation.East;
            }

            if (Math.Abs(position.Y - Height) < 5)
            {
                return ResizeOperation.South;
            }

            return ResizeOperation.None;
        }

        internal static void StartWindowResize(Window window, ResizeOperation operation)
        {
            SendMessage(new WindowInteropHelper(window).Handle, WM_SYSCOMMAND, new IntPtr((int)operation),
                IntPtr.Zero);
        }

        #endregion

        #region Restore and Maximalize window

        /// <summary>
        /// Restore window to the original size
        /// </summary>
        public void Restore()
        {
            // Undoes Maximize by turning resizing back on, leaving the maximized state and then
            // applying the bounds saved at the last Maximize or at construction.
            ResizeMode = ResizeMode.CanResize;
            WindowState = WindowState.Normal;
            AllowResize = true;
            Height = windowHeight;
            Width = windowWidth;
            Left = windowLeft;
            Top = windowTop;
        }

        /// <summary>
        /// Shows window maximized
        /// </summary>
        public void Maximize()
        {
            // The bounds are saved before the state changes, so Restore gets the values the window
            // had while it was normal.
            ResizeMode = ResizeMode.NoResize;
            AllowResize = false;
            SaveWindowPosition();
            WindowState = WindowState.Maximized;
        }

        #endregion

        #region Handling maximization Maximization to not to overlap the TaskBar

        /// <summary>
        /// This function is used to lock the maximized state when the program is shown in Maximized mode
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void LockWindowIfMaximalized(object sender, EventArgs e)
        {
            var source = new WindowInteropHelper(this);
            HwndSource.FromHwnd(source.Handle).AddHook(WndProc);
        }

        /// <summary>
        /// Function used to lock the maximized state when the program is shown in Maximized mode
        /// </summary>
        /// <param name="hwnd"></param>
        /// <param name="msg"></param>
        /// <param name="wParam"></param>
        /// <param name="lParam"></param>
        /// <param name="handled"></param>
        /// <returns></returns>
        private IntPtr WndProc(IntPtr hwnd, int msg, IntPtr wParam, IntPtr lParam, ref bool handled)
        {
            if (msg == WM_SYSCOMMAND)
            {
                // The low four bits of a system command are masked off before comparing, so every
                // variant of the move command matches SC_MOVE.
                int command = wParam.ToInt32() & 0xfff0;

                if (command == SC_MOVE)
                {
                    if (IsMaximalized)
                    {
                        // Setting handled keeps the message from reaching the default window
                        // procedure, so a maximized window cannot be moved through the system move
                        // command.
                        handled = true;
                    }
                }
            }

            return IntPtr.Zero;
        }


        #endregion

        /// <summary>
        /// Save the current position of the logiciel
        /// </summary>
        private void SaveWindowPosition()
        {
            windowHeight = Height;
            windowWidth = Width;
            windowLeft = Left;
            windowTop = Top;
        }
    }
}
