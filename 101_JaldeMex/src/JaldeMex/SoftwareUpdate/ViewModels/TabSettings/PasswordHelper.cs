/*
 * Lets a WPF PasswordBox take part in data binding through a SecureString attached property, since
 * the box's own SecurePassword is not a bindable dependency property. Setting Attach to true hooks
 * the box's PasswordChanged event, which copies the box's SecurePassword into the attached
 * property. Changes that arrive from the binding go the other way: a copy is pushed into the box
 * through a non-public method found by reflection. A private IsUpdating flag, plus unhooking the
 * event during the write, keeps the two directions from feeding back into each other.
 */
using System;
using System.Reflection;
using System.Security;
using System.Windows;
using System.Windows.Controls;
using App.Resources;

namespace JaldeMex.SoftwareUpdate.ViewModels.TabSettings
{
    public static class PasswordHelper
    {

        public static readonly DependencyProperty SecurePasswordProperty =
            DependencyProperty.RegisterAttached(StringDecoder.GetEntry268(), typeof(SecureString), typeof(PasswordHelper),
                new FrameworkPropertyMetadata(new SecureString(), OnSecurePasswordChanged));

        public static readonly DependencyProperty AttachProperty =
           DependencyProperty.RegisterAttached(StringDecoder.GetEntry269(), typeof(bool), typeof(PasswordHelper), new PropertyMetadata(false, Attach));

        private static readonly DependencyProperty _isUpdatingProperty =
           DependencyProperty.RegisterAttached(StringDecoder.GetEntry270(), typeof(bool), typeof(PasswordHelper));


        public static void SetAttach(DependencyObject dp, bool value)
        {
            dp.SetValue(AttachProperty, value);
        }

        public static bool GetAttach(DependencyObject dp)
        {
            return (bool)dp.GetValue(AttachProperty);
        }

        #region Get and Setter
        public static SecureString GetSecurePassword(DependencyObject dp)
        {
            return (SecureString)dp.GetValue(SecurePasswordProperty);
        }

        public static void SetSecurePassword(DependencyObject dp, SecureString value)
        {
            dp.SetValue(SecurePasswordProperty, value);
        }

        private static bool GetIsUpdating(DependencyObject dp)
        {
            return (bool)dp.GetValue(_isUpdatingProperty);
        }

        private static void SetIsUpdating(DependencyObject dp, bool value)
        {
            dp.SetValue(_isUpdatingProperty, value);
        }
        #endregion
        private static void OnSecurePasswordChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var passwordBox = d as PasswordBox;
            if (passwordBox != null)
            {
                // Unhooked while the box is written, so any PasswordChanged raised by the
                // reflective write is not echoed back into the property.
                passwordBox.PasswordChanged -= PasswordChanged;
                // Skipped when the change came from PasswordChanged itself, because the box
                // already holds this password.
                if (!GetIsUpdating(passwordBox))
                {
                    // Looks up a non-public instance method that takes one SecureString, and tries
                    // a second name if the first is not found. If neither exists, the box is left
                    // unchanged.
                    var methodInfo = typeof (PasswordBox).GetMethod(StringDecoder.GetEntry266(), BindingFlags.NonPublic | BindingFlags.Instance, Type.DefaultBinder, new Type[] { typeof(SecureString) }, null);
                    if (methodInfo == null) methodInfo = typeof (PasswordBox).GetMethod(StringDecoder.GetEntry267(), BindingFlags.NonPublic | BindingFlags.Instance, Type.DefaultBinder, new Type[] { typeof(SecureString) }, null);

                    if (methodInfo != null && e.NewValue != null)
                    {
                        // The box is handed a copy, not the bound instance, and the copy is
                        // disposed when the call returns.
                        using (var securePassword = ((SecureString) e.NewValue).Copy())
                        {
                            methodInfo.Invoke(passwordBox, new object[] {securePassword});
                        }
                    }
                }
                // Hooked again after the write, so later typing updates the property again.
                passwordBox.PasswordChanged += PasswordChanged;
            }
        }

        private static void Attach(DependencyObject sender, DependencyPropertyChangedEventArgs e)
        {
            var passwordBox = sender as PasswordBox;

            if (passwordBox == null)
                return;


            // Old and new values are handled separately. Switching Attach from true to false
            // removes the handler, and switching from false to true adds it once.
            if ((bool)e.OldValue)
            {
                passwordBox.PasswordChanged -= PasswordChanged;
            }

            if ((bool)e.NewValue)
            {
                passwordBox.PasswordChanged += PasswordChanged;
            }
        }

        private static void PasswordChanged(object sender, RoutedEventArgs e)
        {
            var passwordBox = sender as PasswordBox;
            if (passwordBox != null)
            {
                // IsUpdating is true only while this assignment runs, which makes
                // OnSecurePasswordChanged skip writing the same password back into the box.
                SetIsUpdating(passwordBox, true);
                SetSecurePassword(passwordBox, passwordBox.SecurePassword);
                SetIsUpdating(passwordBox, false);
            }
        }
    }
}
