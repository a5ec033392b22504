Imports System.ComponentModel

Namespace Base
    ''' <summary>The signed-in user as the bridge reports it: rights, person type, office, commissions.</summary>
    Public Class PTUser
        ''' <summary>
        ''' Shared by every caller; Reset replaces the instance, so a reference taken earlier keeps
        ''' the old user's data.
        ''' </summary>
        Public Shared currentUser As New PTUser

        Public ID As String = ""
        Public personType As BridgeTraderPersonTypes
        Public traderType As BridgeTraderTraderTypes
        Public officeNumber As String = ""
        Public isDealer As Boolean
        Public isGroup As Boolean
        Public AllowCashTrading As Boolean
        Public AllowOptionTrading As Boolean
        Public defaultCommission As New PTDefaultCommissions

        Public Class PTDefaultCommissions
            ''' <summary>
            ''' Nine commission fields, all filled with one value by SetAll.
            ''' </summary>
            Public cashOpenBuy, cashOpenSell, cashCloseBuy, cashCloseSell As Double
            Public optionOpenBuy, optionOpenSell, optionCloseBuy, optionCloseSell, optionKnockout As Double

            Public Sub SetFrom(ByVal account As IBTAccount)
                ' The account's Default commission type goes to all nine fields.
                SetAll(account.DefaultCommission(BridgeTraderCommissionType.Default))
            End Sub

            Friend Sub SetAll(ByVal commission As Double)
                cashOpenBuy = commission : cashOpenSell = commission : cashCloseBuy = commission : cashCloseSell = commission
                optionOpenBuy = commission : optionOpenSell = commission : optionCloseBuy = commission : optionCloseSell = commission
                optionKnockout = commission
            End Sub
        End Class

        ''' <summary>An account's trading defaults; orderSize and orderMode changes are announced.</summary>
        Public Class PTTradingDefaults
            Implements INotifyPropertyChanged
            Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

            ''' <summary>
            ''' A new set of defaults starts with an order size of 1 and the ticket mode.
            ''' </summary>
            Private mOrderSize As Integer = 1
            Private mOrderMode As Models.OrderMode = Models.OrderMode.ShowTicket
            Public lotsSizePresets As New List(Of UInt32)
            Public buyAndSellEnabled As Boolean = True
            Public stopLimitGap As Integer
            Public autoStopLimit As Boolean

            Public Property orderSize As Integer
                Get
                    Return mOrderSize
                End Get
                Set(ByVal value As Integer)
                    ' The change is announced even when the value is unchanged.
                    mOrderSize = value
                    RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("orderSize"))
                End Set
            End Property

            Public Property orderMode As Models.OrderMode
                Get
                    Return mOrderMode
                End Get
                Set(ByVal value As Models.OrderMode)
                    mOrderMode = value
                    RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("orderMode"))
                End Set
            End Property
        End Class

        Public ReadOnly Property isCustomer As Boolean
            Get
                Return personType = BridgeTraderPersonTypes.Customer
            End Get
        End Property

        ''' <summary>Offices are the persons of type 2 (see PTReports.buildOfficeListing).</summary>
        Public ReadOnly Property isOffice As Boolean
            Get
                ' Compared against the literal 2, not an enum member.
                Return personType = 2
            End Get
        End Property

        Public ReadOnly Property isOfficeEmployee As Boolean
            Get
                Return personType = BridgeTraderPersonTypes.OfficeEmployee
            End Get
        End Property

        Public ReadOnly Property isAdmin As Boolean
            Get
                Return personType = BridgeTraderPersonTypes.Admin
            End Get
        End Property

        Public ReadOnly Property isAdminEmployee As Boolean
            Get
                Return personType = BridgeTraderPersonTypes.AdminEmployee
            End Get
        End Property

        ''' <summary>Takes the user from the bridge after login; withCommissions also asks the server for the person's commission.</summary>
        Public Sub SetFrom(ByVal bridge As IBridgeTrader, ByVal withCommissions As Boolean)
            ID = bridge.UserID
            personType = bridge.PersonType
            traderType = bridge.TraderType
            officeNumber = bridge.OfficeNumber
            isDealer = bridge.IsDealer
            ' Any nonzero group number counts as a group.
            isGroup = bridge.GroupNumber <> 0
            AllowCashTrading = bridge.CanTradeCash
            AllowOptionTrading = bridge.CanTradeOptions
            If withCommissions Then
                ' The person is looked up by the ID set just above. When none is found, the
                ' commissions keep their earlier values.
                Dim person As IBridgeTraderPerson = bridge.GetPerson(ID)
                If person IsNot Nothing Then defaultCommission.SetAll(person.DefaultCommission(BridgeTraderCommissionType.Default))
            End If
        End Sub

        Public Sub Reset()
            ' Replaces the shared currentUser, not this instance, so after a Reset every right
            ' check sees a new, empty user.
            currentUser = New PTUser
        End Sub

        ''' <summary>Dealer windows are for dealers only.</summary>
        Public Shared Function UserHasRightsToSeeForm(ByVal formType As Type) As Boolean
            ' Only Type.Name is matched, so a form with one of these names in any namespace is
            ' restricted; every other form returns True. Right after Reset, isDealer is False, so
            ' these five forms are refused.
            Select Case formType.Name
                Case "PTFormDealerCashSummary", "PTFormDealerOptionSummary", "PTFormTransListing", "PTFormLiquidityProviders", "PTFormConfiguration"
                    Return currentUser.isDealer
            End Select
            Return True
        End Function
    End Class
End Namespace
