Option Strict On
Option Explicit On 

Imports ProTrader.Constants

Namespace Forms
Public Class PTFormPleaseWait

    Private mResStr As PTStrings

    Public Sub New()
        MyBase.New()
        mResStr = ProTrader.Main.Main.Strings

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Public Property status() As String
        Get
            Return Me.LabelStatus.Text
        End Get

        Set(ByVal Value As String)
            Me.LabelStatus.Text = Value
            ' Update paints the label at once instead of waiting for the message loop.
            Me.Update()
        End Set
    End Property

    Public Property percentageOfCompletion() As Integer
        Get
            Return Me.ProgressBar.Value
        End Get

        Set(ByVal Value As Integer)
            ' Values outside Minimum to Maximum make ProgressBar throw
            ' ArgumentOutOfRangeException, since nothing here clamps them.
            Me.ProgressBar.Value = Value
            Me.Refresh()
        End Set
    End Property

    Public Enum PTFormPleaseWaitStatus
        ''' <summary>
        ''' Numbering starts at 1, so a zero value falls into Case Else and blanks the label.
        ''' </summary>
        eStatusConnecting = 1
        eStatusLoading
        eInitializing
        eTerminating
    End Enum

    Public Sub SetStatus(ByVal eStatus As PTFormPleaseWaitStatus)
        Try

            Select Case eStatus
                Case PTFormPleaseWaitStatus.eStatusConnecting
                    LabelStatus.Text = mResStr.GetValue("status.connecting")
                Case PTFormPleaseWaitStatus.eStatusLoading
                    LabelStatus.Text = mResStr.GetValue("status.loading")
                Case PTFormPleaseWaitStatus.eInitializing
                    LabelStatus.Text = mResStr.GetValue("status.initializing")
                Case PTFormPleaseWaitStatus.eTerminating
                    LabelStatus.Text = mResStr.GetValue("status.terminating")
                Case Else
                    LabelStatus.Text = ""

            End Select

        Catch
            LabelStatus.Text = ""
        End Try

        Me.Refresh()

    End Sub

    Private Sub ICSFormPleaseWait_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' set form language
            Me.Text = mResStr.GetValue("title.please.wait")

            LabelProduct.Text = ProTrader.Main.Main.ptApplication.ApplicationName
            LabelCopyrightYears.Text = ProTrader.Main.Main.ptApplication.Copyright

            ' The range is set on load, so a percentage assigned before the form loads is checked
            ' against the designer's range instead.
            ProgressBar.Minimum = 0
            ProgressBar.Maximum = 100

        Catch
        End Try
    End Sub

End Class
End Namespace
