using System.Windows;
using System.Windows.Controls;

namespace JaldeMex.SoftwareUpdate
{
    /// <summary>
    /// A message window of the agent with an OK button.
    /// </summary>
    public class MessageBox : Window
    {
        private readonly TextBlock text = new TextBlock { TextWrapping = TextWrapping.Wrap, Margin = new Thickness(12) };

        public MessageBox()
        {
            Width = 420;
            SizeToContent = SizeToContent.Height;
            WindowStartupLocation = WindowStartupLocation.CenterScreen;
            Button ok = new Button { Content = "OK", IsDefault = true, Width = 80, Margin = new Thickness(12), HorizontalAlignment = HorizontalAlignment.Right };
            ok.Click += (s, e) => Close();
            StackPanel panel = new StackPanel();
            panel.Children.Add(text);
            panel.Children.Add(ok);
            Content = panel;
        }

        public string Message
        {
            get { return text.Text; }
            set { text.Text = value; }
        }
    }
}
