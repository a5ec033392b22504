' Button with a wait indicator: disabling it starts and shows an animation, and enabling it stops
' and hides the animation. Text and BackColor pass through to the inner Button, and its click is
' re-raised as this control's Click. SetEnabledThreaded lets any thread change the enabled state
' by marshalling the call onto the UI thread.
Namespace Controls
Public Class PTWaitButton

    Public Sub New()
        InitializeComponent()
        OnCreate()
    End Sub

    Public Property Text() As String
        Get
            Return Me.Button.Text
        End Get
        Set(value As String)
            Me.Button.Text = value
        End Set
    End Property

    Public Overloads Property BackColor() As Color
        Get
            Return Me.Button.BackColor
        End Get
        Set(value As Color)
            Me.Button.BackColor = value
            MyBase.BackColor = value
        End Set
    End Property

    ''' <summary>
    ''' The getter reads the inner button, which reports False whenever this container is disabled,
    ''' because WinForms children inherit their parent's disabled state.
    ''' </summary>
    Public Overloads Property Enabled() As Boolean
        Get
            Return Me.Button.Enabled
        End Get
        Set(ByVal value As Boolean)
            MyBase.Enabled = value
            If value Then
                Me.WaitControl.StopAnimation()
                Me.WaitControl.Visible = False
            Else
                Me.WaitControl.StartAnimation()
                Me.WaitControl.Visible = True
            End If
        End Set
    End Property

    Private Sub OnCreate()
        With Me.WaitControl
            .imgList = Me.ImageList
            .BackgroundImage = Nothing
            .Visible = False
        End With
    End Sub

    Private Sub Button_Click(sender As Object, e As EventArgs) Handles Button.Click
        OnClick(e)
    End Sub

    Private Delegate Sub dlgSetEnabled(ByVal enabled As Boolean)

    ''' <summary>
    ''' Set enabled state of control
    ''' </summary>
    Public Sub SetEnabledThreaded(ByVal enabled As Boolean)
        ' Invoke needs a window handle, so the call is dropped when the control is disposed or
        ' when neither it nor its form has a handle yet.
        If Me.IsDisposed Then Exit Sub
        If Not Me.IsHandleCreated AndAlso (Me.FindForm Is Nothing OrElse Not Me.FindForm.IsHandleCreated) Then Exit Sub
        If Me.InvokeRequired Then
            ' The live top-level control is preferred for marshalling; on the UI thread the
            ' re-entered call finds InvokeRequired False and sets Enabled.
            If Me.TopLevelControl IsNot Nothing AndAlso Not Me.TopLevelControl.IsDisposed AndAlso Me.TopLevelControl.IsHandleCreated Then
                Me.TopLevelControl.Invoke(New dlgSetEnabled(AddressOf SetEnabledThreaded), New Object() {enabled})
            Else
                Me.Invoke(New dlgSetEnabled(AddressOf SetEnabledThreaded), New Object() {enabled})
            End If
            Exit Sub
        End If
        Me.Enabled = enabled
    End Sub

End Class
End Namespace
