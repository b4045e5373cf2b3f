using System.Windows;
using System.Windows.Controls;

namespace LorroRen.Views.Admin
{
    /// <summary>
    /// A small modal window that asks for one line of text, masked as its callers ask
    /// (InputType.Password). Prompt returns what was entered, or null when the window was cancelled
    /// or closed.
    /// </summary>
    public class PromptDialog : Window
    {
        public enum InputType
        {
            Password
        }

        private readonly PasswordBox passwordBox = new PasswordBox();

        private PromptDialog(string text, string caption, string defaultValue, InputType inputType)
        {
            Title = caption;
            SizeToContent = SizeToContent.WidthAndHeight;
            ResizeMode = ResizeMode.NoResize;
            WindowStartupLocation = WindowStartupLocation.CenterScreen;

            passwordBox.Password = defaultValue;

            Button ok = new Button { Content = "OK", IsDefault = true, MinWidth = 75, Margin = new Thickness(0, 10, 5, 0) };
            ok.Click += (sender, e) => DialogResult = true;
            Button cancel = new Button { Content = "Cancel", IsCancel = true, MinWidth = 75, Margin = new Thickness(0, 10, 0, 0) };
            StackPanel buttons = new StackPanel { Orientation = Orientation.Horizontal, HorizontalAlignment = HorizontalAlignment.Right };
            buttons.Children.Add(ok);
            buttons.Children.Add(cancel);

            StackPanel panel = new StackPanel { Margin = new Thickness(10), MinWidth = 300 };
            panel.Children.Add(new TextBlock { Text = text, Margin = new Thickness(0, 0, 0, 5) });
            panel.Children.Add(passwordBox);
            panel.Children.Add(buttons);
            Content = panel;
            Loaded += (sender, e) => passwordBox.Focus();
        }

        public static string Prompt(string text, string caption, string defaultValue, InputType inputType)
        {
            PromptDialog dialog = new PromptDialog(text, caption, defaultValue, inputType);
            if (dialog.ShowDialog() != true)
            {
                return null;
            }
            return dialog.passwordBox.Password;
        }
    }
}
