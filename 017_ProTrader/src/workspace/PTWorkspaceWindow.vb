Option Explicit On 

Namespace workspace
    ''' <summary>
    ''' This class represents a single window/form in a workspace template. 
    ''' </summary>
    ''' <remarks>
    ''' Inherit this class if you want to implement some modifications to a windows/form specific to workspace settings.
    ''' <example>
    ''' Here is an example how to implement a PTWorkspaceWinSample for a PTFormSample window:
    ''' <code>
    ''' Imports PTPresentation
    ''' Namespace PTWorkspace
    '''    Public Class PTWorkspaceWinSample
    '''       Inherits PTWorkspaceWindow
    '''        Public variable1 as integer
    '''        Public variable2 as integer
    '''        Public variable3 as string
    '''
    '''        Protected Overrides Sub CopyToCore(ByVal target As System.Windows.Forms.Form)
    '''            MyBase.CopyToCore(target)
    '''            Dim frm As PTFormSample = CType(target, PTFormSample)
    '''            frm.variable1 = variable1
    '''            frm.variable2 = variable2
    '''            frm.variable3 = variable3
    '''        End Sub
    '''        Public Overrides Sub SetFrom(ByRef source As System.Windows.Forms.Form)
    '''            MyBase.SetFrom(source)
    '''            Dim frm As PTFormSample = CType(source, PTFormSample)
    '''            variable1 = frm.variable1
    '''            variable2 = frm.variable2
    '''            variable3 = frm.variable3
    '''        End Sub
    '''    End Class
    '''End Namespace
    ''' </code>
    ''' </example>
    ''' </remarks>
    Public Class PTWorkspaceWindow
        Implements IPTWorkspaceWindow
        ''' <summary>
        ''' The public fields are what the XML serializer writes to the template. Members marked
        ''' XmlIgnore exist only at run time.
        ''' </summary>
        Public id As Integer
        Public name As String
        Public text As String
        Public top As Integer
        Public left As Integer
        Public height As Integer
        Public width As Integer
        Public state As System.Windows.Forms.FormWindowState
        ''' <summary>
        ''' Each new instance gets a fresh Guid unless a loaded template supplies one.
        ''' </summary>
        Public dockWorkspaceWindowMapperId As Guid = Guid.NewGuid()
        Public dockWorkspaceWindowTitleEdited As Boolean = False

        Private Delegate Sub CopyToDelegate(ByRef target As System.Windows.Forms.Form)

        ''' <summary>
        ''' This method can be called to copy all settings from the PTWorkspaceWindow to the specified Form.
        ''' </summary>
        ''' <param name="target">The target form that will be used for coping the workspace settings.</param>
        ''' <remarks>
        ''' This method only copies the settings (e.g. position, size, ...) that are stored in the workspace template.
        ''' It does not create the form instance. Use the CreateForm method for creating a new instance. This method
        ''' should always be called when the form is created. If you want to implement additional workspace 
        ''' settings that should be setup an created by the form itselfe, than do this by overwriting the
        ''' CopyToCore method in yout inherited class.</remarks>
        Public Sub CopyTo(ByRef target As System.Windows.Forms.Form) Implements IPTWorkspaceItem(Of System.Windows.Forms.Form).CopyTo

            'Required in case the code is invoked by a different thread
            If target.InvokeRequired Then
                ' When called off the UI thread, the method re-enters itself through BeginInvoke,
                ' preferring the top-level control once its handle exists. It then returns at
                ' once, so the settings are not yet applied when the caller continues.
                If target.TopLevelControl IsNot Nothing AndAlso target.TopLevelControl.IsHandleCreated Then
                    target.TopLevelControl.BeginInvoke(New CopyToDelegate(AddressOf CopyTo), target)
                Else
                    target.BeginInvoke(New CopyToDelegate(AddressOf CopyTo), target)
                End If
                Return
            End If

            ' OnWorkspaceLoad runs only after all settings are copied, so the form sees the
            ' restored values.
            CopyToCore(target)
            If TypeOf target Is Forms.PTForm Then
                CType(target, Forms.PTForm).OnWorkspaceLoad()
            End If
        End Sub

        ''' <summary>
        ''' This method can be overwritten in inherited classes if some special handling is required while loading the workspace.
        ''' </summary>
        ''' <param name="target">The target form that will be used for coping the workspace settings.</param>
        ''' <remarks>
        ''' The current implementation of this methods does the following:</p>
        ''' <list>
        '''    <item><description>
        '''        Set the position and size that is stored in the workspace template, the WindowState and the name of the form.
        ''' </description></item>
        ''' </list></remarks>
        Protected Overridable Sub CopyToCore(ByVal target As System.Windows.Forms.Form)
            ' Position is set before the state. A stored size of zero or less leaves the form's
            ' own size.
            target.Top = top
            target.Left = left
            target.WindowState = state
            target.Name = name
            If height > 0 Then target.Height = height
            If width > 0 Then target.Width = width
            ' widthFromWorkspace receives the stored width as it is, including zero.
            If TypeOf target Is Forms.PTForm Then
                CType(target, Forms.PTForm).widthFromWorkspace = width
            End If
        End Sub

        ''' <summary>
        ''' This method should be overwritten in inherited classes, if more settings should be stored in a workspace.
        ''' </summary>
        ''' <param name="source">The Form that has to be stored in the workspace. </param>
        Public Overridable Sub SetFrom(ByRef source As System.Windows.Forms.Form) Implements IPTWorkspaceItem(Of System.Windows.Forms.Form).SetFrom
            top = source.Top
            left = source.Left
            height = source.Height
            width = source.Width
            state = source.WindowState
            text = source.Text
            name = source.Name
            ' The title-edited flag is updated only when Tag holds FormSettings; otherwise the
            ' previous value stays.
            If Not source.Tag Is Nothing AndAlso TypeOf source.Tag Is Forms.FormSettings Then dockWorkspaceWindowTitleEdited = CType(source.Tag, Forms.FormSettings).IsTitleEdited
        End Sub

        ''' <summary>
        ''' This method compares the settings in this object to the ones stored in the given Form. 
        ''' </summary>
        ''' <param name="toForm">The Form that has to be compared to the settings stored in the workspace.</param>
        ''' <returns>Returns true if the settings are the same, false if the settings are different.</returns>
        ''' <remarks>This function is used to determine if the user has changed something in the current window
        '''  and if this change has to be stored in the current workspace. All settings in the variables defined 
        '''   in PTWorkspaceWindow are compared.</remarks>
        Public Overridable Function IsEqual(ByRef toForm As System.Windows.Forms.Form) As Boolean Implements IPTWorkspaceItem(Of System.Windows.Forms.Form).IsEqual

            If top <> toForm.Top Then
                Return False
            End If

            If left <> toForm.Left Then
                Return False
            End If

            If height <> toForm.Height Then
                Return False
            End If

            If width <> toForm.Width Then
                Return False
            End If

            If state <> toForm.WindowState Then
                Return False
            End If
            ' Titles count only when compareTitles is set. It defaults to False and is not saved
            ' with the template.
            If text <> toForm.Text And compareTitles Then
                Return False
            End If

            If name <> toForm.Name Then
                Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' This method should not be overwritten. Overwrite the CreateFormCore method instead.
        ''' </summary>
        ''' <returns>The Form object.</returns>
        ''' <remarks>
        ''' This method creates the form. It
        ''' <li>Instantiates the form using the type stored in the templateFilename and returns it.</li>
        ''' <li>If the current user does not have the rights to see this form, it will not be created and null will be returned.</li>
        ''' </remarks>
        Public Function CreateForm() As System.Windows.Forms.Form Implements IPTWorkspaceWindow.CreateForm

            ' Returns Nothing if the window is disabled, its type cannot be resolved, the user
            ' lacks rights, or construction throws. Callers must skip such windows.
            If IsWindowEnabled AndAlso Not FormType Is Nothing AndAlso ProTrader.Base.PTUser.UserHasRightsToSeeForm(FormType) Then
                Try
                    Return CreateFormCore()
                Catch ex As Exception
                    Models.Application.ApplicationModel.AppMsgBox.DebugMsg(ex, "Exception creating form of type " & FormType.ToString)
                End Try
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' This method creates the form.
        ''' </summary>
        ''' <returns>The Form object.</returns>
        ''' <remarks>Overwrite this method, if the form should not be created by a parameterless constructor.
        ''' <example>
        '''  Here is an example for a PTWorkspaceWinSample that overwrites the CreateFormCore method, 
        '''  to create a PTFormSample form that will be provided by the application developer. 
        '''  Assume that the SetupForms method creates an instance of this PTWorkspaceWinSample for each window/form
        '''  that should be part of the workspace.
        ''' <code_VB>
        ''' Imports PTPresentation
        ''' Namespace PTWorkspace
        '''    Public Class PTWorkspaceWinSample
        '''       Inherits PTWorkspaceWindow
        '''        Public variable1 as integer
        '''        Public variable2 as integer
        '''        Public variable3 as string
        '''
        '''        Protected Overrides Sub CopyToCore(ByVal target As System.Windows.Forms.Form)
        '''            MyBase.CopyToCore(target)
        '''            Dim frm As PTFormSample = CType(target, PTFormSample)
        '''            frm.variable1 = variable1
        '''            frm.variable2 = variable2
        '''            frm.variable3 = variable3
        '''        End Sub
        ''' 
        '''        Public Overrides Function CreateFormCore() AS System.Windows.Forms.Form
        '''            dim frm as new PTFormSample(true, variable1, variable2, variable3)
        '''            return frm
        '''        End Function
        '''    End Class
        '''End Namespace
        ''' </code_VB>
        ''' </example>
        ''' </remarks>
        Protected Overridable Function CreateFormCore() As System.Windows.Forms.Form
            Try
                ' First tries a constructor taking the arguments (True, True). If that throws, it
                ' falls back to the parameterless constructor.
                Return CType(Activator.CreateInstance(FormType, True, True), Form)
            Catch ex As Exception
                Return CType(Activator.CreateInstance(FormType), Form)
            End Try
        End Function
        Private mFormType As Type
        Private mAssemblyName As String

        Public ReadOnly Property FormType As Type Implements IPTWorkspaceWindow.FormType
            Get
                ' assemblyName holds an assembly-qualified name, but only the part before the
                ' first comma is passed on. For example, "ProTrader.Forms.PTFormChartFX,
                ' ProTrader, ..." gives "ProTrader.Forms.PTFormChartFX". Type.GetType looks for
                ' such a name only in the calling assembly and mscorlib, and returns Nothing if it
                ' is not found. The type is resolved again on every read.
                If mAssemblyName IsNot Nothing Then
                    Dim s As String() = mAssemblyName.Split(","c)
                    If s Is Nothing OrElse s.Count < 1 OrElse String.IsNullOrEmpty(s(0)) Then
                        mFormType = Nothing
                    Else
                        mFormType = Type.GetType(s(0))
                    End If
                End If
                Return mFormType
            End Get
        End Property

        Public Property assemblyName As String
            Get
                Return mAssemblyName
            End Get
            Set(value As String)
                ' The cached type is cleared when the name changes or is set to Nothing. With no
                ' name set, FormType returns that cleared value.
                If value Is Nothing OrElse Not mAssemblyName = value Then
                    mFormType = Nothing
                End If
                mAssemblyName = value
            End Set
        End Property

        Public Overridable ReadOnly Property IsWindowEnabled As Boolean Implements IPTWorkspaceWindow.IsWindowEnabled
            Get
                Return True
            End Get
        End Property

        Private mForm As Form
        ''' <summary>
        ''' Contains the Form instance, if a window is currently open or null.
        ''' </summary>

        <Xml.Serialization.XmlIgnoreAttribute()>
        Public Property Form As Form
            Get
                Return mForm
            End Get
            Set(value As Form)
                ' Setting a form records its type so the template can recreate it. Setting Nothing
                ' keeps the last recorded type.
                mForm = value
                If mForm IsNot Nothing Then
                    assemblyName = mForm.GetType.AssemblyQualifiedName
                End If
            End Set
        End Property

        Private mCompareTitles As Boolean = False

        <Xml.Serialization.XmlIgnoreAttribute()>
        Public Property compareTitles As Boolean
            Get
                Return mCompareTitles
            End Get
            Set(value As Boolean)
                mCompareTitles = value
            End Set
        End Property
    End Class

End Namespace
