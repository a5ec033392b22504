' Builds and manages one row of a preferences panel: a localized label plus an editor chosen by
' the runtime type of value. Color and Font values get a sample label with select and reset
' buttons, Booleans a check box, isCombo a drop-down list, a Panel value is placed as is, and
' anything else a text box, read-only with a browse button when isFile is set. After construction
' the owner sets value, defaultValue and the flags, then calls CreateControl to place the controls
' in the parent's columns. Dialogs and control events raise OnValidateControl, UpdateValue copies
' control state back into value, and Save raises OnSave. Every item shares the parent's Strings,
' toolTip, columns and panel.
Imports PTStrings
Imports Models.Application
Imports ProTrader.Forms


Namespace Base

    Public Class PTPreferenceItem

        ''' <summary>
        ''' Resource key given to the constructor; looked up in the parent's Strings to produce
        ''' mText.
        ''' </summary>
        Private ReadOnly mResource As String
        Private mText As String
        ''' <summary>
        ''' Row caption label; stays Nothing until CreateControl runs, which is why SetItemText
        ''' checks it.
        ''' </summary>
        Private mLbl As Label
        ''' <summary>
        ''' Owning panel that supplies localized strings, the shared tooltip, the column layout and
        ''' the container panel.
        ''' </summary>
        Private mParent As PTPreferencePanel

        'IMPORTANT: Remember to set the value with event handlers at
        'the PTForm_Load() event. Otherwise, the value will reset
        'each time when you change tab and go back.
        Public value As Object

        ''' <summary>
        ''' Reset copies this into value, and Validate_Control uses it to decide whether the text
        ''' must be numeric.
        ''' </summary>
        Public defaultValue As Object
        ''' <summary>
        ''' Editor built by CreateControl, or the Panel held in value itself.
        ''' </summary>
        Public control As Control
        ''' <summary>
        ''' Chooses a ComboBox, but only when value is not a Color, Font or Boolean, since those
        ''' branches are tested first.
        ''' </summary>
        Public isCombo As Boolean
        ''' <summary>
        ''' Makes the text box read-only and adds a browse button; also makes hasButton True.
        ''' </summary>
        Public isFile As Boolean
        ''' <summary>
        ''' Passed unchanged to the OpenFileDialog filter.
        ''' </summary>
        Public fileFilter As String
        ''' <summary>
        ''' Placed in column 2; cleared at the start of each CreateControl call.
        ''' </summary>
        Public selectButton As Button
        ''' <summary>
        ''' Placed in column 3 and created only for Color and Font values.
        ''' </summary>
        Public setDefaultButton As Button

        'Use this to specify a default folder for a file control.
        Public defaultFolder As String

        'Use False to disable controls. True to enable
        Public isEnabled As Boolean

        'Specify here if you want "isEnabled" to be used.
        Public setEnabled As Boolean

        'If no extra controls, set this to an empty list.
        Public extraControls As New List(Of Control)

        'Only used to set the default color
        Public foreColor As Color
        ''' <summary>
        ''' Applied to the font sample label by Reset; foreColor holds the current choice.
        ''' </summary>
        Public defaultForeColor As Color

        ''' <summary>
        ''' Initialise the combo box values
        ''' </summary>
        Public Event OnInitializeCombo(ByRef combo As ComboBox)

        ''' <summary>
        ''' Validates the control values when user clicks OK
        ''' </summary>
        ''' <remarks>
        ''' Set <paramref name="valid"/> to False if the textBox value is not valid
        ''' </remarks>
        Public Event OnValidate(ByRef textBox As TextBox, ByRef valid As Boolean)

        ''' <summary>
        ''' Save the value to the setting file
        ''' </summary>
        ''' <remarks>
        ''' You don't need to set the value to defaultValue if value = Nothing
        ''' </remarks>
        Public Event OnSave(ByRef sender As PTPreferenceItem)

        ''' <summary>
        ''' When control is changed by user, you can validate the value
        ''' </summary>
        Public Event OnValidateControl(sender As Object)

        ''' <summary>
        ''' True for a Color or Font value or when isFile is set, judged from the flags alone
        ''' whether or not any button exists yet.
        ''' </summary>
        Public ReadOnly Property hasButton() As Boolean
            Get
                If TypeOf value Is Color Then
                    Return True
                ElseIf TypeOf value Is Font Then
                    Return True
                ElseIf isFile Then
                    Return True
                End If
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Localized caption resolved from the resource key.
        ''' </summary>
        Public ReadOnly Property Text() As String
            Get
                Return mText
            End Get

        End Property

        ''' <summary>
        ''' Resolves the caption at once, so the parent's Strings must already be usable when the
        ''' item is created.
        ''' </summary>
        Public Sub New(ByRef parent As PTPreferencePanel, key As String)
            mParent = parent
            mResource = key
            SetItemText()
        End Sub

        ''' <summary>
        ''' Re-reads the caption and pushes it to the label and the editor's tooltip if they already
        ''' exist, so it can be called again after CreateControl to refresh the text.
        ''' </summary>
        Public Sub SetItemText()
            Me.mText = mParent.Strings.GetValue(mResource)
            If mLbl IsNot Nothing Then
                mLbl.Text = mText
            End If
            If Me.control IsNot Nothing Then
                SetControlToolTip()
            End If
        End Sub

        ''' <summary>
        ''' Sets button captions and tooltips according to the value's type; a FlashModePanel value
        ''' updates its own buttons. Extra controls are then translated through their tags.
        ''' </summary>
        Public Sub SetControlText()
            If TypeOf value Is Color Then
                If Me.selectButton IsNot Nothing Then
                    selectButton.Text = mParent.Strings.GetValue("button.select.color")
                    mParent.toolTip.SetToolTip(Me.selectButton, mParent.Strings.GetValue("ttip.button.select.color"))
                End If
                If Me.setDefaultButton IsNot Nothing Then
                    Me.setDefaultButton.Text = mParent.Strings.GetValue("button.reset")
                    mParent.toolTip.SetToolTip(Me.setDefaultButton, mParent.Strings.GetValue("ttip.button.reset.to.default"))
                End If
            ElseIf TypeOf value Is Font Then
                If Me.control IsNot Nothing Then
                    control.Text = mParent.Strings.GetValue("lbl.preference.font.sample")
                End If
                If Me.selectButton IsNot Nothing Then
                    selectButton.Text = mParent.Strings.GetValue("button.select.font")
                    Me.mParent.toolTip.SetToolTip(Me.selectButton, Me.mParent.Strings.GetValue("ttip.button.select.font"))
                End If
                If Me.setDefaultButton IsNot Nothing Then
                    setDefaultButton.Text = mParent.Strings.GetValue("button.reset")
                    mParent.toolTip.SetToolTip(Me.setDefaultButton, mParent.Strings.GetValue("ttip.button.reset.to.default"))
                End If
            ElseIf TypeOf value Is PTFormPreferences.FlashModePanel Then
                CType(value, PTFormPreferences.FlashModePanel).UpdateButtonText(mParent.Strings)
            ElseIf isFile Then
                If Me.selectButton IsNot Nothing Then
                    selectButton.Text = mParent.Strings.GetValue("button.browse")
                    Me.mParent.toolTip.SetToolTip(Me.selectButton, Me.mParent.Strings.GetValue("ttip.button.browse.file"))
                End If
            End If
            SetControlTextByTag(Me.extraControls)
        End Sub

        ''' <summary>
        ''' Treats any String Tag as a resource key. CreateControl later replaces each extra
        ''' control's Tag with this item, so later calls reach only their string-tagged children.
        ''' </summary>
        Private Sub SetControlTextByTag(controls As IEnumerable(Of Control))
            ' An empty collection returns at once.
            If controls IsNot Nothing AndAlso Not controls.Any Then
                Return
            End If
            For Each ctrl As Control In controls
                If TypeOf ctrl.Tag Is String Then
                    ctrl.Text = mParent.Strings.GetValue(CStr(ctrl.Tag))
                End If
                ' Recurses into child controls, so string-tagged controls nested inside an extra
                ' panel are translated too.
                SetControlTextByTag(ctrl.Controls.Cast(Of Control))
            Next
        End Sub

        ''' <summary>
        ''' Always copies defaultValue into value, then makes the existing editor show it. A Boolean
        ''' default goes to the check box before the isCombo test is reached.
        ''' </summary>
        Public Overridable Sub Reset()
            value = defaultValue
            ' With no default, value becomes Nothing while the editor keeps showing its old
            ' content.
            If defaultValue Is Nothing OrElse Me.control Is Nothing Then
                Return
            End If
            If TypeOf value Is Color Then
                control.BackColor = CType(value, Color)
                Me.mParent.toolTip.SetToolTip(control, CType(value, Color).ToString())
            ElseIf TypeOf value Is Font Then
                ' The Font branch assumes the editor is the sample Label built by CreateControl.
                CType(control, Label).Font = CType(value, Font)
                CType(control, Label).ForeColor = defaultForeColor
                Me.mParent.toolTip.SetToolTip(control, CType(value, Font).ToString())
            ElseIf TypeOf value Is Boolean Then
                CType(control, CheckBox).Checked = CBool(value)
            Else
                If Me.isCombo Then
                    CType(control, ComboBox).SelectedValue = value
                ElseIf TypeOf control Is TextBox Then
                    control.Text = CStr(value)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Copies the editor's state into value. Combo and check box are matched by control type,
        ''' Color and Font labels by the current value's type, and a text box last. Text always
        ''' comes back as a String, so a default of 10 can become "10". A Panel editor matches no
        ''' branch and leaves value unchanged.
        ''' </summary>
        Public Overridable Sub UpdateValue()
            If Me.control IsNot Nothing Then
                If TypeOf control Is ComboBox Then
                    value = CType(control, ComboBox).SelectedValue
                ElseIf TypeOf control Is CheckBox Then
                    value = CType(control, CheckBox).Checked
                ElseIf TypeOf value Is Color Then
                    value = CType(control, Label).BackColor
                ElseIf TypeOf value Is Font Then
                    value = CType(control, Label).Font
                    Me.foreColor = CType(control, Label).ForeColor
                ElseIf TypeOf control Is TextBox Then
                    value = control.Text
                End If
            End If
        End Sub

        ''' <summary>
        ''' Only raises OnSave; the attached handlers do any persisting of value.
        ''' </summary>
        Public Overridable Sub Save()
            RaiseEvent OnSave(Me)
        End Sub

        ''' <summary>
        ''' Builds the row at vertical position top: caption in column 0, editor in column 1, select
        ''' button in column 2, reset button in column 3, then any extra controls.
        ''' </summary>
        Public Overridable Sub CreateControl(top As Integer)
            Dim isPanel As Boolean = False
            mLbl = New Label
            mLbl.Text = Me.mText
            mLbl.Top = top
            mLbl.Left = mParent.columns(0).left
            mLbl.Width = mParent.columns(0).width
            mParent.panel.Controls.Add(mLbl)
            ' Cleared so buttons from an earlier call are not reused or re-added for a value type
            ' that has none.
            selectButton = Nothing
            setDefaultButton = Nothing

            ' Branch order matters: Color, Font and Boolean are tested before isCombo, so isCombo
            ' has no effect on those types.
            If TypeOf value Is Color Then
                control = New Label
                control.BackColor = CType(value, Color)
                CType(control, Label).BorderStyle = BorderStyle.Fixed3D
                mParent.toolTip.SetToolTip(control, CType(value, Color).ToString())
                selectButton = New Button
                setDefaultButton = New Button
                AddHandler selectButton.Click, AddressOf ButtonColor_Click
                AddHandler setDefaultButton.Click, AddressOf ButtonReset_Click
            ElseIf TypeOf value Is Font Then
                control = New Label
                ' White background for the font sample; ButtonFont_Click swaps it when the chosen
                ' color would match it.
                control.BackColor = Drawing.Color.White
                CType(control, Label).BorderStyle = BorderStyle.Fixed3D
                CType(control, Label).ForeColor = Me.foreColor
                CType(control, Label).Font = CType(value, Font)
                CType(control, Label).TextAlign = ContentAlignment.TopLeft
                mParent.toolTip.SetToolTip(control, CType(value, Font).ToString())
                selectButton = New Button
                setDefaultButton = New Button
                AddHandler selectButton.Click, AddressOf ButtonFont_Click
                AddHandler setDefaultButton.Click, AddressOf ButtonReset_Click
            ElseIf TypeOf value Is Boolean Then
                control = New CheckBox
                control.Text = ""
                CType(control, CheckBox).Checked = CBool(value)
                ' Check boxes and text boxes validate when focus leaves them; combos validate on
                ' every selection change.
                AddHandler CType(control, CheckBox).LostFocus, AddressOf Validate_Control
            ElseIf isCombo Then
                control = New ComboBox
                CType(control, ComboBox).DropDownStyle = ComboBoxStyle.DropDownList
                AddHandler CType(control, ComboBox).SelectedIndexChanged, AddressOf Validate_Control
            ElseIf TypeOf value Is Panel Then
                isPanel = True
                control = CType(value, Control)

            Else
                control = New TextBox
                control.BackColor = Drawing.Color.White
                ' A Nothing value shows as an empty text box.
                If value Is Nothing Then
                    CType(control, TextBox).Text = ""
                Else
                    CType(control, TextBox).Text = value.ToString
                End If

                AddHandler CType(control, TextBox).LostFocus, AddressOf Validate_Control
                If Me.isFile Then
                    selectButton = New Button
                    AddHandler selectButton.Click, AddressOf ButtonBrowseFile_Click
                    ' Read-only, so the path can only change through the browse dialog.
                    CType(control, TextBox).ReadOnly = True
                End If
            End If
            ' Runs after the buttons are created so their captions and tooltips can be set.
            SetControlText()

            If control IsNot Nothing Then
                control.Top = top
                control.Left = mParent.columns(1).left
                If Not isPanel Then
                    control.Width = mParent.columns(1).width
                Else
                    control.Width = mParent.panel.Width - control.Left
                    control.Anchor = AnchorStyles.Left Or AnchorStyles.Top Or AnchorStyles.Right
                End If
                mParent.panel.Controls.Add(control)
                SetControlToolTip()
            End If

            If TypeOf control Is ComboBox Then
                ' Handlers fill the list first, then the stored value is selected; the
                ' SelectedIndexChanged handler wired above may raise OnValidateControl during
                ' this.
                RaiseEvent OnInitializeCombo(CType(control, ComboBox))
                CType(control, ComboBox).SelectedValue = value
            End If

            If selectButton IsNot Nothing Then
                selectButton.Top = top
                selectButton.Left = mParent.columns(2).left
                selectButton.Width = mParent.columns(2).width
                mParent.panel.Controls.Add(selectButton)
                ' Enabled state is applied to the buttons only when setEnabled asks for it; the
                ' editor itself is not touched.
                If setEnabled Then
                    selectButton.Enabled = isEnabled
                End If
            End If
            If setDefaultButton IsNot Nothing Then
                setDefaultButton.Top = top
                setDefaultButton.Left = mParent.columns(3).left
                setDefaultButton.Width = mParent.columns(3).width
                mParent.panel.Controls.Add(setDefaultButton)
                If setEnabled Then
                    setDefaultButton.Enabled = isEnabled
                End If
            End If
            ' Extras start at column 4 when the parent reports thereAreControls, otherwise at
            ' column 3. Each one advances pos by its width plus its height, the height acting as a
            ' gap: at left 500, a 24 by 23 control puts the next one at 547.
            If extraControls.Count > 0 Then
                Dim pos As Integer
                If mParent.thereAreControls Then
                    pos = mParent.columns(4).left
                Else
                    pos = mParent.columns(3).left
                End If
                For Each extraControl As Control In extraControls
                    extraControl.Top = top
                    extraControl.Left = pos
                    ' Lets handlers find the owning item from an extra control, replacing any
                    ' string tag it had.
                    extraControl.Tag = Me
                    pos += (extraControl.Width + extraControl.Height)
                    mParent.panel.Controls.Add(extraControl)
                Next
            End If

            'Refresh the control to display the text/caption
            For Each ctrl In mParent.panel.Controls
                ' Makes every control in the container visible, not only this row's.
                If Not CType(ctrl, Control).Visible Then
                    CType(ctrl, Control).Visible = True
                End If
            Next

        End Sub

        ''' <summary>
        ''' Color and Font editors keep their value text as tooltip; every other editor shows the
        ''' caption.
        ''' </summary>
        Private Sub SetControlToolTip()
            If Not TypeOf value Is Font And Not TypeOf value Is Color Then
                mParent.toolTip.SetToolTip(Me.control, Me.mText)
            End If
        End Sub

        ''' <summary>
        ''' Opens the dialog on the current color and on OK updates value, the sample and its
        ''' tooltip immediately, without waiting for UpdateValue.
        ''' </summary>
        Private Sub ButtonColor_Click(sender As Object, e As EventArgs)
            Dim dialog As New ColorDialog
            dialog.AllowFullOpen = True
            dialog.ShowHelp = True
            dialog.Color = CType(value, Color)

            If dialog.ShowDialog() = DialogResult.OK Then
                value = dialog.Color
                CType(control, Label).BackColor = dialog.Color
                mParent.toolTip.SetToolTip(control, CType(value, Color).ToString())
                RaiseEvent OnValidateControl(Me.control)
            End If
        End Sub

        ''' <summary>
        ''' Any result other than Cancel is accepted. The chosen color lives only on the sample's
        ''' ForeColor until UpdateValue copies it into foreColor.
        ''' </summary>
        Private Sub ButtonFont_Click(sender As Object, e As EventArgs)
            Dim dialog As New FontDialog
            dialog.ShowColor = False
            dialog.Font = CType(value, Font)
            dialog.ShowColor = True
            dialog.Color = foreColor

            If dialog.ShowDialog() <> DialogResult.Cancel Then
                value = dialog.Font
                CType(control, Label).Font = CType(value, Font)
                CType(control, Label).ForeColor = dialog.Color
                ' Keeps the sample readable: white text on the white background flips the
                ' background to black, and any other color matching the background turns it white.
                If dialog.Color = CType(control, Label).BackColor Then
                    If dialog.Color = Color.White Then
                        CType(control, Label).BackColor = Color.Black
                    Else
                        CType(control, Label).BackColor = Color.White
                    End If
                End If
                mParent.toolTip.SetToolTip(control, CType(value, Font).ToString())
                RaiseEvent OnValidateControl(Me.control)
            End If
        End Sub

        Private Sub ButtonReset_Click(sender As Object, e As EventArgs)

            ' Restores the default and then notifies listeners as if the user had edited the
            ' control.
            Me.Reset()
            RaiseEvent OnValidateControl(Me.control)
        End Sub

        ''' <summary>
        ''' Raises OnValidateControl first, then checks that numeric settings hold numbers. Booleans
        ''' are excluded because IsNumeric returns True for them; for a default of 10 and text "abc"
        ''' an error is shown and focus returns to the editor.
        ''' </summary>
        Private Sub Validate_Control(sender As Object, e As EventArgs)
            RaiseEvent OnValidateControl(sender)
            If IsNumeric(Me.defaultValue) And Not TypeOf Me.defaultValue Is Boolean And Not Me.isCombo Then
                If Not IsNumeric(Me.control.Text) Then
                    ApplicationModel.AppMsgBox.ErrorMsg("error.invalid.value")
                    Me.control.Focus()
                End If
            End If
        End Sub

        ''' <summary>
        ''' Opens the file dialog starting from defaultFolder made absolute. A current value with a
        ''' directory part overrides it: "data\a.csv" starts in "data" with "a.csv" preselected,
        ''' while a bare "a.csv" keeps defaultFolder. On OK the path goes straight into value, the
        ''' text box and its tooltip.
        ''' </summary>
        Private Sub ButtonBrowseFile_Click(ByVal sender As Object, ByVal e As EventArgs)

            Try
                Dim dialog As New OpenFileDialog

                dialog.InitialDirectory = ""
                If Not String.IsNullOrEmpty(defaultFolder) Then
                    dialog.InitialDirectory = System.IO.Path.GetFullPath(Me.defaultFolder)
                End If
                dialog.Filter = Me.fileFilter
                dialog.FilterIndex = 0
                dialog.RestoreDirectory = True
                dialog.CheckFileExists = True
                dialog.CheckPathExists = True

                If TypeOf Me.value Is String AndAlso Not String.IsNullOrEmpty(CType(Me.value, String)) Then
                    If System.IO.Path.GetFileName(CStr(Me.value)).Trim <> CStr(Me.value).Trim Then
                        dialog.InitialDirectory = System.IO.Path.GetDirectoryName(CType(Me.value, String))
                    End If
                    dialog.FileName = System.IO.Path.GetFileName(CStr(Me.value))
                End If

                If dialog.ShowDialog() = DialogResult.OK Then
                    value = dialog.FileName
                    control.Text = dialog.FileName
                    mParent.toolTip.SetToolTip(control, dialog.FileName)
                    RaiseEvent OnValidateControl(Me.control)
                End If

            Catch ex As Exception
                ' Any exception from path handling or the dialog is reported through the error
                ' message box with the file-not-found message.
                ApplicationModel.AppMsgBox.ErrorMsg("error.file.not.found", ex)
            End Try

        End Sub

        ''' <summary>
        ''' In case there are some other buttons or controls set to be visible in the same row
        ''' This moves each control to the correct positions
        ''' </summary>
        Public Sub UpdateControlPositions()
            ' pos from the select button is overwritten by the reset-button step, so extras start
            ' just after the reset button when it exists, otherwise at column 3's left edge.
            Dim pos As Integer
            If Me.selectButton IsNot Nothing Then
                selectButton.Left = mParent.columns(2).left
                pos = selectButton.Left + selectButton.Width + selectButton.Height
            Else
                pos = mParent.columns(2).left
            End If
            If Me.setDefaultButton IsNot Nothing Then
                Me.setDefaultButton.Left = mParent.columns(3).left
                pos = setDefaultButton.Left + setDefaultButton.Width + setDefaultButton.Height
            Else
                pos = mParent.columns(3).left
            End If
            If Me.extraControls.Count > 0 Then
                For Each ctrl In Me.extraControls
                    ctrl.Left = pos
                    ' Same width-plus-height spacing as CreateControl uses for extra controls.
                    pos += ctrl.Width + ctrl.Height
                Next
            End If

        End Sub

    End Class

End Namespace
