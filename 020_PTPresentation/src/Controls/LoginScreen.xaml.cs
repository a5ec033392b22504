/*
 * Login view logic that puts focus on the password box when the view model already has a username
 * and on the username box otherwise. It turns Enter, OK, Cancel and the remember-username check
 * box into the OKClick, CancelClick and RememberUsernameChanged events, and does so only while a
 * DataContext is set.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

namespace PTPresentation.Controls
{
  public partial class LoginScreen
  {
    public event EventHandler OKClick;
    public event EventHandler CancelClick;
    public event EventHandler RememberUsernameChanged;
    public LoginScreen()
    {
      InitializeComponent();
      TextBoxPassword.IsVisibleChanged += IsVisibleChanged;
      TextBoxName.IsVisibleChanged += IsVisibleChanged;
    }

    /// <summary>
    /// Runs when either box changes visibility and assumes the DataContext is a LoginViewModel.
    /// </summary>
    private void IsVisibleChanged(object sender,
    DependencyPropertyChangedEventArgs e)
    {
      if (((ViewModels.LoginViewModel)DataContext).TextBoxName.Length > 0)
      {
        SetPasswordFocus();
        return;
      }

      SetUsernameFocus();
    }
    public void SetUsernameFocus()
    {
      // Focus fails on an element that is not focusable, so Focusable is set first, and
      // Keyboard.Focus then gives the box keyboard focus too.
      TextBoxName.Focusable = true;
      TextBoxName.Focus();
      Keyboard.Focus(TextBoxName);
    }
    public void SetPasswordFocus()
    {
      TextBoxPassword.Focusable = true;
      TextBoxPassword.Focus();
      Keyboard.Focus(TextBoxPassword);
    }

    private void OnKeyDown(object sender, KeyEventArgs e)
    {
      if (e.Key != Key.Return && e.Key != Key.Enter)
      {
        return;
      }
      // Marked handled so the key press does not bubble further.
      e.Handled = true;
      if (DataContext != null)
      {
        ((ViewModels.LoginViewModel)DataContext).TextBoxPassword = TextBoxPassword.Password;
        // PasswordBox.Password is not a dependency property and cannot be bound, so it is copied
        // to the view model before OKClick is raised.
        OKClick(this, new EventArgs());
        return;
      }
    }

    private void btnOK_Click(object sender, RoutedEventArgs e)
    {
      if (DataContext != null)
      {
        ((ViewModels.LoginViewModel)DataContext).TextBoxPassword = TextBoxPassword.Password;
        OKClick(this, new EventArgs());
        return;
      }
    }

    private void btnCancel_Click(object sender, RoutedEventArgs e)
    {
      if (DataContext != null)
      {
        CancelClick(this, new EventArgs());
        return;
      }
    }


    private void RememberUserNameChkBox_Checked(object sender, RoutedEventArgs e)
    {
      if (DataContext != null)
      {
        RememberUsernameChanged(this, new EventArgs());
        return;
      }
    }
  }
}
