' Displays a form; implementers receive a Guid alongside each form.
Namespace workspace
Public Interface IPTPositioner
    Sub DisplayForm(form As Form, guid As Guid)
End Interface
End Namespace
