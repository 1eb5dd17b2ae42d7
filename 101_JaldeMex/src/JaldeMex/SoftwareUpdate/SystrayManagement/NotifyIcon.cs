using System;
using System.Drawing;
using System.IO;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media.Imaging;

namespace JaldeMex.SoftwareUpdate.SystrayManagement
{
    /// <summary>
    /// The agent's icon in the notification area, with WPF image, context menu and click event.
    /// </summary>
    public sealed class NotifyIcon : IDisposable
    {
        private readonly System.Windows.Forms.NotifyIcon icon = new System.Windows.Forms.NotifyIcon();
        private BitmapFrame image;

        public NotifyIcon()
        {
            icon.MouseUp += OnMouseUp;
        }

        public event MouseButtonEventHandler MouseLeftButtonUp;

        public ContextMenu ContextMenu { get; set; }

        public BitmapFrame Icon
        {
            get { return image; }
            set
            {
                image = value;
                icon.Icon = value == null ? null : ToIcon(value);
            }
        }

        public string Text
        {
            get { return icon.Text; }
            set { icon.Text = value; }
        }

        public NotifyIconVisibility IconVisibility
        {
            get { return icon.Visible ? NotifyIconVisibility.Visible : NotifyIconVisibility.Hidden; }
            set { icon.Visible = value == NotifyIconVisibility.Visible; }
        }

        private void OnMouseUp(object sender, System.Windows.Forms.MouseEventArgs e)
        {
            if (e.Button == System.Windows.Forms.MouseButtons.Left)
            {
                MouseLeftButtonUp?.Invoke(this, new MouseButtonEventArgs(Mouse.PrimaryDevice, Environment.TickCount, MouseButton.Left) { RoutedEvent = Mouse.MouseUpEvent });
            }
            else if (e.Button == System.Windows.Forms.MouseButtons.Right && ContextMenu != null)
            {
                ContextMenu.IsOpen = true;
            }
        }

        private static Icon ToIcon(BitmapFrame frame)
        {
            PngBitmapEncoder encoder = new PngBitmapEncoder();
            encoder.Frames.Add(frame);
            using (MemoryStream stream = new MemoryStream())
            {
                encoder.Save(stream);
                stream.Position = 0;
                using (Bitmap bitmap = new Bitmap(stream))
                {
                    return System.Drawing.Icon.FromHandle(bitmap.GetHicon());
                }
            }
        }

        public void Dispose()
        {
            icon.Dispose();
        }
    }
}
