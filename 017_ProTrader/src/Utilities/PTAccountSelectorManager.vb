' Specializes the generic accounts manager for plain string person values and ties it to a
' PTAccountSelector control, whose person text box gets its own tooltip. Base flags are set after
' base initialization, and language updates wait until the selector and its tooltip exist.
Option Strict Off
Option Explicit On

Imports ProTrader.Utilities.Format

Namespace Utilities
Public Class PTAccountSelectorManager
    Inherits PTAccountsManagerBase(Of String)

    Protected mAcctSelector As Controls.PTAccountSelector

    Public Sub New(ByVal selector As Controls.PTAccountSelector, ByVal hostForm As ProTrader.Forms.PTForm)
        MyBase.New(selector, hostForm)
        mAcctSelector = selector
    End Sub

    ''' <summary>
    ''' Person object and person value are the same string, so the mapping is identity in both
    ''' directions.
    ''' </summary>
    Protected Overrides Function GetPersonObject(ByVal cust As String) As String
        Return cust
    End Function

    Protected Overrides Function GetPersonValue(ByVal personObj As String) As String
        Return personObj
    End Function

    Protected Overrides Sub OnBeforeSelectionReset()
        OfficeIsEnabled = True
        PersonIsEnabled = True
    End Sub

    Protected Overrides Sub OnOfficeListingUpdated()
        ' Base handling runs only when the person entry is not a text box.
        If Not PersonIsTextBox Then MyBase.OnOfficeListingUpdated()
    End Sub

    Public Overrides Sub Initialize(ByRef app As ProTrader.Base.PTApplication)
        MyBase.Initialize(app)

        AllPersonItemIsIncluded = True
        PersonIsTextBox = False
        PersonIsVisible = True
        ' Office visibility follows mHasOffices, read after base initialization has run.
        OfficeIsVisible = mHasOffices
    End Sub

    Protected Overrides Sub UpdateLanguage()

        ' The base language update and the person tooltip are both skipped until the selector and
        ' its tooltip exist; the tooltip text is set after the base update.
        If (mAcctSelector IsNot Nothing AndAlso mAcctSelector.ToolTip IsNot Nothing) Then
            MyBase.UpdateLanguage()

            mAcctSelector.ToolTip.SetToolTip(mAcctSelector.TextBoxPerson, mPersonToolTipText)

        End If

    End Sub


End Class
End Namespace
