' XmlSerializer types for a transaction listing result: a queryresults root holding row elements,
' each mapped to a PTTransListingItem with an optional nested lp element. Fields keep values in
' the form the XML gives them; the XmlIgnore properties turn them into dates, flags, enums and a
' display name each time they are read. Dates are parsed by Conversion.StrToDateEN on every
' access, and the put indicator and position type prefer their display_ variants when present.
Imports System.Xml.Serialization
Imports ProTrader.Utilities
Namespace Base
    <XmlRoot("queryresults")> _
    Public Class PTXmlTransListingItem
        ''' <summary>
        ''' Each row element becomes one item; the constructor creates the list, so a result with no
        ''' rows gives an empty list instead of Nothing.
        ''' </summary>
        <XmlElement("row")> Public queryresults As List(Of PTTransListingItem)
        Public Sub New()
            queryresults = New List(Of PTTransListingItem)
        End Sub
    End Class
    Public Class PTTransListingLPInfo

        ''' <summary>
        ''' Liquidity-provider details for one row, read from the nested lp element.
        ''' </summary>
        <XmlElement("lp_name")> Public LPName As String
        <XmlElement("lp_settle_price")> Public LPFilled As Double
        <XmlElement("lp_order_id")> Public LPOrderID As String

    End Class
    Public Class PTTransListingItem

        Public Enum PTType

            open
            closed
        End Enum

        Public Enum PTPRocessedIndicator
            pending
            processed
            cancelled
        End Enum

        <XmlElement(ElementName:="order_number")> Public orderNumber As String
        <XmlElement(ElementName:="bkr")> Public broker As String
        <XmlElement(ElementName:="clerk")> Public clerk As String
        ''' <summary>
        ''' The person_number element maps here, and it must hold a number that fits in a Long for
        ''' deserialization to succeed.
        ''' </summary>
        <XmlElement(ElementName:="person_number")> Public customerNo As Long
        <XmlElement(ElementName:="first_name")> Public firstName As String
        <XmlElement(ElementName:="middle_name")> Public middleName As String
        <XmlElement(ElementName:="title")> Public title As String
        <XmlElement(ElementName:="suffix")> Public suffix As String
        <XmlElement(ElementName:="last_name")> Public lastName As String
        ''' <summary>
        ''' Kept as raw text and parsed by transDate on each read.
        ''' </summary>
        <XmlElement(ElementName:="date")> Public transDateStr As String

        <XmlElement(ElementName:="currency")> Public currency As String
        <XmlElement(ElementName:="buyind")> Public buyIndicator As String

        <XmlElement(ElementName:="month")> Public expiryStr As String
        <XmlElement(ElementName:="putind")> Public putIndicatorStr As String
        ''' <summary>
        ''' When present, this value is used by PutIndicator in place of putind.
        ''' </summary>
        <XmlElement("display_putind")> Public displayPutIndicatorStr As String
        <XmlElement(ElementName:="quantity")> Public quantity As Long
        <XmlElement(ElementName:="order_type")> Public orderTypeStr As String

        <XmlElement(ElementName:="requested_price")> Public requestedPrice As Double
        <XmlElement(ElementName:="openind")> Public openIndicator As String

        <XmlElement(ElementName:="strike")> Public strike As Double

        <XmlElement(ElementName:="filled")> Public filled As Double

        ''' <summary>
        ''' Not used by settledDate, which parses settleddate_datetime instead.
        ''' </summary>
        <XmlElement(ElementName:="settled_date")> Public settledDateStr As String
        <XmlElement(ElementName:="proc_ind")> Public processedIndStr As String
        <XmlElement(ElementName:="comm")> Public commission As Double
        <XmlElement(ElementName:="position_type")> Public positionTypeStr As String
        <XmlElement(ElementName:="display_position_type")> Public displayPositionTypeStr As String
        <XmlElement(ElementName:="office_number")> Public officeNumber As Integer

        <XmlElement(ElementName:="settleddate_datetime")> Public settledDateTimeStr As String
        <XmlElement(ElementName:="openind_numeric")> Public openIndNumeric As Integer
        ''' <summary>
        ''' Numeric status code that processIndicator maps to an enum value.
        ''' </summary>
        <XmlElement(ElementName:="processedind")> Public processedInd As Integer
        ''' <summary>
        ''' The field initializer runs on construction, so LPInfo is an empty object rather than
        ''' Nothing when a row has no lp element.
        ''' </summary>
        <XmlElement("lp")> Public LPInfo As New PTTransListingLPInfo
        <XmlElement(ElementName:="activity_success")> Public activity_success As Integer

        <XmlIgnore()> Public ReadOnly Property transDate() As Date
            Get
                Return Conversion.StrToDateEN(transDateStr)

            End Get
        End Property
        <XmlIgnore()> Public ReadOnly Property expiry() As Date
            Get
                Return Conversion.StrToDateEN(expiryStr)
            End Get
        End Property

        <XmlIgnore()> Public ReadOnly Property settledDate() As Date
            Get
                Return Conversion.StrToDateEN(settledDateTimeStr)
            End Get
        End Property

        ''' <summary>
        ''' Matching ignores case and surrounding spaces, so " buy" counts; a row with no buyind
        ''' element leaves buyIndicator Nothing and this property throws NullReferenceException.
        ''' </summary>
        <XmlIgnore()> Public ReadOnly Property isBuy() As Boolean
            Get
                Return buyIndicator.ToUpper.Trim = "BUY"

            End Get
        End Property

        ''' <summary>
        ''' Exact match on the normalized indicator, so a value that only contains CASH does not
        ''' count.
        ''' </summary>
        <XmlIgnore()> Public ReadOnly Property isCash() As Boolean
            Get
                Return PutIndicator = "CASH"
            End Get
        End Property

        <XmlIgnore()> Public ReadOnly Property isPut() As Boolean
            Get
                ' Knockout puts count as puts, so "kop " normalizes to KOP and makes isPut and
                ' isKnockoutOption True and isCall False.
                Return New String() {"PUT", "KOP"}.Contains(PutIndicator)
            End Get
        End Property

        <XmlIgnore()> Public ReadOnly Property isCall() As Boolean
            Get
                Return New String() {"CALL", "KOC"}.Contains(PutIndicator)
            End Get
        End Property

        <XmlIgnore()> Public ReadOnly Property isKnockoutOption() As Boolean
            Get
                Return New String() {"KOP", "KOC"}.Contains(PutIndicator)
            End Get
        End Property

        <XmlIgnore()> Public ReadOnly Property isForward() As Boolean
            Get
                ' A substring match, so any indicator containing FORWARD counts.
                Return PutIndicator.Contains("FORWARD")
            End Get
        End Property

        ''' <summary>
        ''' Code 0 gives pending and 2 gives processed; every other code, 1 included, gives
        ''' cancelled.
        ''' </summary>
        <XmlIgnore()> Public ReadOnly Property processIndicator() As PTPRocessedIndicator
            Get
                If processedInd = 0 Then
                    Return PTPRocessedIndicator.pending

                ElseIf processedInd = 2 Then
                    Return PTPRocessedIndicator.processed
                Else
                    Return PTPRocessedIndicator.cancelled
                End If

            End Get
        End Property

        ''' <summary>
        ''' Only 2 gives closed; 1, 0 and any other value give open.
        ''' </summary>
        <XmlIgnore()> Public ReadOnly Property type() As PTType
            Get
                If openIndNumeric = 1 Then
                    Return PTType.open
                ElseIf openIndNumeric = 2 Then
                    Return PTType.closed
                Else
                    Return PTType.open
                End If
            End Get
        End Property

        ''' <summary>
        ''' Joins the trimmed title, first, middle and last names, skipping empty parts, then
        ''' appends the suffix. For title "T", first "A", middle empty, last "C" and suffix "S" the
        ''' result is "T A C S". Without a last name or a suffix, a trailing space remains; a part
        ''' missing from the XML is Nothing and makes Trim throw.
        ''' </summary>
        <XmlIgnore()> Public ReadOnly Property customerName() As String
            Get
                Dim ptTitle As String
                Dim ptFirstName As String
                Dim ptMiddleName As String
                Dim ptFamilyName As String
                Dim ptSuffix As String
                Dim name As String
                ptTitle = Me.title.Trim
                ptFirstName = Me.firstName.Trim
                ptMiddleName = Me.middleName.Trim
                ptFamilyName = Me.lastName.Trim
                ptSuffix = Me.suffix.Trim
                name = ""
                If ptTitle <> "" Then name = name & ptTitle & " "
                If ptFirstName <> "" Then name = name & ptFirstName & " "
                If ptMiddleName <> "" Then name = name & ptMiddleName & " "
                If ptFamilyName <> "" Then name = name & ptFamilyName

                If ptSuffix <> "" Then name = (name.TrimEnd & " " & ptSuffix).Trim

                Return name
            End Get
        End Property

        Public ReadOnly Property PositionType As String
            Get
                ' The If operator picks the display value whenever it is not Nothing, even when it
                ' is an empty string.
                Return If(displayPositionTypeStr, positionTypeStr)
            End Get
        End Property

        Public ReadOnly Property PutIndicator As String
            Get
                ' Uppercased and trimmed so the checks above compare against fixed capitals; this
                ' throws when both the display and the raw indicator are missing.
                Return If(displayPutIndicatorStr, putIndicatorStr).ToUpper.Trim
            End Get
        End Property


        ''' <summary>
        ''' True for Nothing and for N/A in any case with surrounding spaces, so " n/a " gives True;
        ''' an empty string gives False.
        ''' </summary>
        Public Shared Function ValueIsNotApplicable(ByVal value As String) As Boolean
            Return value Is Nothing OrElse value.Trim.ToUpper = "N/A"
        End Function
    End Class
End Namespace
