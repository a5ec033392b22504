' Plain data classes that the workspace serializes to XML: account selection, cash quote control
' settings, checker-grid column groups, colours, fonts, and grid columns and rows. Several of them
' pair a SetFrom that captures a live object (a Drawing.Color, a Drawing.Font or a quote request)
' with an IsEqual that compares a live object against the stored copy. CopyTo, ToColor or ToFont
' then rebuild the live value. Collections are untyped ArrayLists whose XmlArrayItem attributes
' give the element name and item type, and ShouldSerialize methods keep unset fields out of the
' output. PTXmlColor and PTXmlFont also define value equality, hash codes and operators over the
' same fields their IsEqual compares.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms
Imports System.Xml.Serialization
Imports Models
Imports MelneVio.MelneVioLib

Namespace workspace

''' <summary> Xml containers of workspace in Pro Trader </summary>
Public Class PTXmlAccount
	Public selectedOffice As String
	Public selectedPerson As String

	''' <summary>
	''' XmlSerializer calls this to decide whether to write selectedPerson, so a null or empty
	''' person is left out of the XML.
	''' </summary>
	Public Function ShouldSerializeselectedPerson() As Boolean
		Return Not String.IsNullOrEmpty(selectedPerson)
	End Function

	Public Function IsEqual(ByRef xmlAccount As PTXmlAccount) As Boolean
		' String.Equals, unlike the VB = operator, tells Nothing apart from an empty string, so an
		' unset office and an empty one compare as different.
		If Not String.Equals(selectedOffice, xmlAccount.selectedOffice) Then Return False
		If Not String.Equals(selectedPerson, xmlAccount.selectedPerson) Then Return False
		Return True
	End Function
End Class
Public Class PTXmlCashControl
	Implements IPTWorkspaceItem(Of Object)

	Public symbol As String
	''' <summary>
	''' These defaults hold until deserialization changes them; SetFrom and CopyTo never touch the
	''' two price types.
	''' </summary>
	Public leftPriceType As Integer = 4
	Public rightPriceType As Integer = 5
	Public amount As ULong = 1
	Public tenorPeriod As String = ""
	Public tenorDate As DateTime
	Public instrumentType As InstrumentType = Models.InstrumentType.Undefined

	''' <summary>
	''' Only the symbol and the two price types decide equality, so records that differ in amount,
	''' tenor or instrument type can still be equal. The argument must be a PTXmlCashControl, or the
	''' cast throws.
	''' </summary>
	Public Function IsEqual(ByRef toObj As Object) As Boolean Implements IPTWorkspaceItem(Of Object).IsEqual
		If CType(toObj, PTXmlCashControl).symbol <> symbol Then Return False
		If CType(toObj, PTXmlCashControl).leftPriceType <> leftPriceType Then Return False
		If CType(toObj, PTXmlCashControl).rightPriceType <> rightPriceType Then Return False

		Return True
	End Function

	''' <summary>
	''' Copies the quote fields but not the price types, so the target keeps its own leftPriceType
	''' and rightPriceType.
	''' </summary>
	Public Sub CopyTo(ByRef target As Object) Implements IPTWorkspaceItem(Of Object).CopyTo
		CType(target, PTXmlCashControl).symbol = Me.symbol
		CType(target, PTXmlCashControl).amount = Me.amount
		CType(target, PTXmlCashControl).instrumentType = Me.instrumentType
		CType(target, PTXmlCashControl).tenorPeriod = Me.tenorPeriod
		CType(target, PTXmlCashControl).tenorDate = Me.tenorDate
	End Sub

	Public Sub SetFrom(ByRef source As Object) Implements IPTWorkspaceItem(Of Object).SetFrom
		' A source that is not an IQuoteRequest leaves the record unchanged.
		If TypeOf source Is IQuoteRequest Then
			Dim myQR As IQuoteRequest = CType(source, IQuoteRequest)
			Me.symbol = myQR.Instrument.ID
			Me.amount = myQR.Amount
			Me.instrumentType = myQR.Instrument.InstrumentType
			If TypeOf myQR.Instrument Is IOption Then
				Me.tenorPeriod = CType(myQR.Instrument, IOption).TenorValue
				Me.tenorDate = CType(myQR.Instrument, IOption).ExpiryDate
			Else
				' A non-option instrument gets the tenor "ON" and keeps whatever tenorDate the
				' record already held.
				Me.tenorPeriod = "ON"
			End If
		End If
	End Sub
End Class

Public Class PTXmlCheckerGridColGroup
	Public id As Integer
	Public width As Integer
	Public visible As Boolean

	Public Function IsEqual(ByRef colGroup As PTXmlCheckerGridColGroup) As Boolean
		If id <> colGroup.id Then Return False
		If width <> colGroup.width Then Return False
		If visible <> colGroup.visible Then Return False
		Return True
	End Function
End Class

Public Class PTXmlCheckerGridColGroups
	''' <summary>
	''' The attribute makes XmlSerializer write each list item as a ColumnGroup element and read it
	''' back as PTXmlCheckerGridColGroup.
	''' </summary>
	<XmlArrayItem(ElementName:="ColumnGroup", IsNullable:=False, Namespace:="http://www.xmlstore.example", Type:=GetType(PTXmlCheckerGridColGroup))>
	Public Items As ArrayList
	Public Sub New()
		Items = New ArrayList()
	End Sub
End Class

Public Class PTXmlCheckerGrid
	Public columnGroups As PTXmlCheckerGridColGroups
	Public Sub New()
		Me.columnGroups = New PTXmlCheckerGridColGroups
	End Sub
End Class

Public Class PTXmlColor
	Implements IPTWorkspaceColor

	''' <summary>
	''' Raw ARGB components; they are captured even for a named colour, but ToColor ignores them in
	''' that case.
	''' </summary>
	Public A As Byte
	Public R As Byte
	Public G As Byte
	Public B As Byte

	''' <summary>
	''' When isNamedColor is set, ToColor rebuilds the colour from this name alone.
	''' </summary>
	Public name As String
	Public isNamedColor As Boolean

	Public Sub CopyTo(ByRef aColor As Drawing.Color) Implements IPTWorkspaceColor.CopyTo

	End Sub
	Public Sub SetFrom(ByRef aColor As Drawing.Color) Implements IPTWorkspaceColor.SetFrom
		A = aColor.A
		R = aColor.R
		G = aColor.G
		B = aColor.B
		name = aColor.Name
		isNamedColor = aColor.IsNamedColor
	End Sub
	''' <summary>
	''' All six fields must match, so a named colour and an unnamed one with the same ARGB differ:
	''' Color.Red has IsNamedColor True, while Color.FromArgb(255, 255, 0, 0) has it False.
	''' </summary>
	Public Function IsEqual(ByRef aColor As Drawing.Color) As Boolean Implements IPTWorkspaceColor.IsEqual
		If A <> aColor.A Then Return False
		If R <> aColor.R Then Return False
		If G <> aColor.G Then Return False
		If B <> aColor.B Then Return False
		If name <> aColor.Name Then Return False
		If isNamedColor <> aColor.IsNamedColor Then Return False
		Return True
	End Function

	Public Function ToColor() As Color Implements IPTWorkspaceColor.ToColor
		If isNamedColor Then
			Return Color.FromName(name)
		Else
			Return Color.FromArgb(A, R, G, B)
		End If
	End Function

	Public Sub SetFrom(ByVal alpha As Byte, ByVal red As Byte, ByVal green As Byte, ByVal blue As Byte) Implements IPTWorkspaceColor.SetFrom
		Me.A = alpha
		Me.B = blue
		Me.R = red
		Me.G = green
		' The name is taken last, after the components and the flag are set, so ToColor goes down
		' the FromArgb branch and yields the unnamed colour's name, for example ffff0000 for alpha
		' 255, red 255, green 0, blue 0.
		Me.isNamedColor = False
		Me.name = ToColor.Name
	End Sub

	Sub New()
	End Sub
	Sub New(ByVal alpha As Byte, ByVal red As Byte, ByVal green As Byte, ByVal blue As Byte)
		SetFrom(alpha, red, green, blue)
	End Sub
	Sub New(ByRef aColor As Color)
		SetFrom(aColor)
	End Sub

	''' <summary>
	''' An argument that is not a PTXmlColor becomes Nothing and compares unequal; otherwise the
	''' other record is rebuilt with ToColor and checked by IsEqual.
	''' </summary>
	Public Overrides Function Equals(ByVal obj As Object) As Boolean
		Return Me.Equals(TryCast(obj, PTXmlColor))
	End Function

	Private Overloads Function Equals(ByVal obj As PTXmlColor) As Boolean
		If obj Is Nothing Then
			Return False
		End If
		If ReferenceEquals(Me, obj) Then
			Return True
		End If
		Dim aColor As Color = obj.ToColor
		Return (Me.IsEqual(aColor))
	End Function

	Public Overrides Function GetHashCode() As Integer
		' Combines the fields IsEqual compares with a 17/23 multiply-add in a Long, then narrows
		' the result with LongToIntegerNoOverflow.
		Dim hash As Long = 17
		Try
			hash = hash * 23 + Me.A.GetHashCode
			hash = hash * 23 + Me.R.GetHashCode
			hash = hash * 23 + Me.G.GetHashCode
			hash = hash * 23 + Me.B.GetHashCode
			If Me.name Is Nothing Then
				hash = hash * 23
			Else
				hash = hash * 23 + Me.name.GetHashCode
			End If
			hash = hash * 23 + Me.isNamedColor.GetHashCode
		Catch ex As Exception

		End Try
		Return MelneVio.modSharedFunctions.LongToIntegerNoOverflow(hash)
	End Function

	Public Overrides Function ToString() As String
		Return String.Format("{0} [A={1},R={2},G={3},B={4}]", Me.name, Me.A, Me.R, Me.G, Me.B)
	End Function

	Public Shared Operator =(ByVal left As PTXmlColor, ByVal right As PTXmlColor) As Boolean
		' A Nothing record equals only another Nothing record.
		If left Is Nothing Then Return right Is Nothing
		Return left.Equals(right)
	End Operator
	Public Shared Operator <>(ByVal left As PTXmlColor, ByVal right As PTXmlColor) As Boolean
		Return Not (left = right)
	End Operator
	Public Shared Operator =(ByVal left As PTXmlColor, ByVal right As Color) As Boolean
		' A Nothing record never equals a Color, since Color is a structure and cannot itself be
		' Nothing.
		If left Is Nothing Then Return False
		Return left.IsEqual(right)
	End Operator
	Public Shared Operator <>(ByVal left As PTXmlColor, ByVal right As Color) As Boolean
		Return Not (left = right)
	End Operator
	Public Shared Operator =(ByVal left As Color, ByVal right As PTXmlColor) As Boolean
		If right Is Nothing Then Return False
		Return right.IsEqual(left)
	End Operator
	Public Shared Operator <>(ByVal left As Color, ByVal right As PTXmlColor) As Boolean
		Return Not (left = right)
	End Operator
End Class

Public Class PTXmlFont
	''' <summary>
	''' SetFrom sets this; when it is still zero, PointSize works it out from the stored font. Because
	''' it is private, XML serialization neither writes nor reads it.
	''' </summary>
	Private m_sizeInPoints As Single

	Public Property fontFamily As String
	Public Property graphicsUnit As System.Drawing.GraphicsUnit
	Public Property charSet As Byte?
	Public Property size As Single
	Public Property style As System.Drawing.FontStyle
	''' <summary>
	''' Carried for serialization only; SetFrom, IsEqual and the hash code leave it alone.
	''' </summary>
	Public Property foreColor As PTXmlColor

	Public Sub SetFrom(ByVal aFont As Drawing.Font)
		Me.fontFamily = aFont.FontFamily.Name
		Me.graphicsUnit = aFont.Unit
		Me.charSet = aFont.GdiCharSet
		Me.size = aFont.Size
		Me.style = aFont.Style
		' Caching the point size here means PointSize does not have to build a font later.
		Me.m_sizeInPoints = aFont.SizeInPoints
	End Sub
	''' <summary>
	''' The first call on a deserialized record builds a temporary Font, reads its SizeInPoints and
	''' disposes it; later calls return the cached value.
	''' </summary>
	Private Function PointSize() As Single
		If Me.m_sizeInPoints = 0 Then
			Using aFont As Font = ToFont()
				Me.m_sizeInPoints = aFont.SizeInPoints
			End Using
		End If
		Return Me.m_sizeInPoints
	End Function
	Public Function ToFont() As Font
		' A missing character set falls back to 1, and the font is always created as non-vertical
		' through the final False argument.
		Return New Drawing.Font(Me.fontFamily, Me.size, Me.style, Me.graphicsUnit, Me.charSet.GetValueOrDefault(1), False)
	End Function
	''' <summary>
	''' Family name, point size and style decide equality, while unit and character set do not, so a
	''' stored font in one unit equals a live font in another unit when both come to the same size
	''' in points.
	''' </summary>
	Public Function IsEqual(ByRef aFont As Drawing.Font) As Boolean
		If aFont Is Nothing Then Return False
		If Me.fontFamily <> aFont.FontFamily.Name Then Return False
		If Me.PointSize <> aFont.SizeInPoints Then Return False
		If Me.style <> aFont.Style Then Return False
		Return True
	End Function

	Public Overrides Function Equals(ByVal obj As Object) As Boolean
		Return Me.Equals(TryCast(obj, PTXmlFont))
	End Function

	Private Overloads Function Equals(ByVal obj As PTXmlFont) As Boolean
		If obj Is Nothing Then
			Return False
		End If
		If ReferenceEquals(Me, obj) Then
			Return True
		End If
		' The temporary font is disposed in Finally whether IsEqual returns or throws.
		Dim aFont As Font = obj.ToFont
		Try
			Return (Me.IsEqual(aFont))
		Finally
			aFont.Dispose()
		End Try
	End Function

	Public Overrides Function GetHashCode() As Integer
		Dim hash As Long = 17
		Try
			If Me.fontFamily Is Nothing Then
				hash = hash * 23
			Else
				hash = hash * 23 + Me.fontFamily.GetHashCode
			End If
			' Hashing goes through PointSize, so it may build and dispose a temporary font.
			hash = hash * 23 + Me.PointSize.GetHashCode
			hash = (hash * 23) + Me.style.GetHashCode
		Catch ex As Exception

		End Try
		Return MelneVio.modSharedFunctions.LongToIntegerNoOverflow(hash)
	End Function

	Public Overrides Function ToString() As String
		Return String.Format("{0} [Size={1}, Style={2}, GdiCharSet={3}, Units={4}]", Me.fontFamily, Me.size, Me.style.ToString, Me.charSet.GetValueOrDefault(1), Me.graphicsUnit.ToString)
	End Function

	Public Shared Operator =(ByVal left As PTXmlFont, ByVal right As PTXmlFont) As Boolean
		If left Is Nothing Then Return right Is Nothing
		Return left.Equals(right)
	End Operator
	Public Shared Operator <>(ByVal left As PTXmlFont, ByVal right As PTXmlFont) As Boolean
		Return Not (left = right)
	End Operator
	Public Shared Operator =(ByVal left As PTXmlFont, ByVal right As Drawing.Font) As Boolean
		' Unlike the colour operators, Nothing on both sides counts as equal here, and Nothing
		' against a real font counts as unequal.
		If left Is Nothing Then Return right Is Nothing
		Return left.IsEqual(right)
	End Operator
	Public Shared Operator <>(ByVal left As PTXmlFont, ByVal right As Drawing.Font) As Boolean
		Return Not (left = right)
	End Operator
	Public Shared Operator =(ByVal left As Font, ByVal right As PTXmlFont) As Boolean
		If right Is Nothing Then Return left Is Nothing
		Return right.IsEqual(left)
	End Operator
	Public Shared Operator <>(ByVal left As Font, ByVal right As PTXmlFont) As Boolean
		Return Not (left = right)
	End Operator
End Class

Public Class PTXmlGridColumn
	''' <summary>
	''' -1 marks a column without an id: ShouldSerializeid keeps it out of the XML, and XML without
	''' an id reads back as -1.
	''' </summary>
	Public id As Integer = -1
	Public name As String
	Public order As Integer
	Public width As Integer
	Public sort As Integer
	Public visible As Boolean

	Public Function ShouldSerializeid() As Boolean
		If id < 0 Then Return False
		Return True
	End Function

	''' <summary>
	''' A zero width is left out of the XML and reads back as zero.
	''' </summary>
	Public Function ShouldSerializewidth() As Boolean
		If width = 0 Then Return False
		Return True
	End Function

	''' <summary>
	''' Column position (order) is not part of the comparison; name, id, width, sort and visible
	''' are.
	''' </summary>
	Public Function IsEqual(ByRef col As PTXmlGridColumn) As Boolean

		If name <> col.name Then Return False
		If id <> col.id Then Return False
		If width <> col.width Then Return False
		If sort <> col.sort Then Return False
		If visible <> col.visible Then Return False
		Return True

	End Function

End Class

Public Class PTXmlGridColumns
	<XmlArrayItem(ElementName:="Column", IsNullable:=False, Namespace:="http://www.xmlstore.example", Type:=GetType(PTXmlGridColumn))>
	Public Items As ArrayList
	Public Sub New()
		Items = New ArrayList()
	End Sub
	''' <summary>
	''' Linear scan that returns the first column with the id, or Nothing. Each item is cast to
	''' PTXmlGridColumn, so any other object in Items throws InvalidCastException.
	''' </summary>
	Public Function Search(ByVal id As Integer) As PTXmlGridColumn
		For Each xmlCol As PTXmlGridColumn In Me.Items
			If xmlCol.id = id Then
				Return xmlCol
			End If
		Next
		Return Nothing
	End Function
End Class

Public Class PTXmlGridRow
	''' <summary>
	''' id and value are the two keys that PTXmlGridRows.Search uses to find a row.
	''' </summary>
	Public id As Integer
	Public value As String

	<XmlArray("values"), XmlArrayItem("cvp")>
	Public values As New List(Of ColValuePair)
	Public Structure ColValuePair
		Public Name As String
		Public Value As String
	End Structure

	''' <summary>
	''' Pairs are structures, so a found pair cannot be changed in place inside the list. The old
	''' pair is removed and a new one appended, which moves an updated column to the end.
	''' </summary>
	Public Sub AddColValue(ByVal Field As String, ByVal Value As String)
		Dim Item As ColValuePair
		For Each kvp As ColValuePair In values
			If kvp.Name = Field Then
				Item = kvp
				Exit For
			End If
		Next
		If Item.Name = Field Then
			values.Remove(Item)
		End If
		Item.Name = Field
		Item.Value = Value
		values.Add(Item)
	End Sub

	Public Function ColValueExists(ByVal Field As String) As Boolean
		Dim ReturnValue = False
		For Each kvp As ColValuePair In values
			If kvp.Name = Field Then
				ReturnValue = True
				Exit For
			End If
		Next
		Return ReturnValue
	End Function

	''' <summary>
	''' Returns the value of the first pair with that name, or String.Empty when the column has
	''' none.
	''' </summary>
	Public Function GetColValue(ByVal Field As String) As String
		Dim Item As ColValuePair
		For Each kvp As ColValuePair In values
			If kvp.Name = Field Then
				Item = kvp
				Exit For
			End If
		Next
		If Item.Name = Field Then
			Return Item.Value
		Else
			Return String.Empty
		End If
	End Function

	''' <summary>
	''' Pairs are compared as whole structures (name and value) and Contains ignores position, so
	''' rows holding the same pairs in different orders are equal. The count check keeps a shorter
	''' list from passing as a subset.
	''' </summary>
	Public Function IsEqual(ByRef xmlRow As PTXmlGridRow) As Boolean
		If id <> xmlRow.id Then Return False
		If value <> xmlRow.value Then Return False
		If values.Count <> xmlRow.values.Count Then Return False
		For Each kvp As ColValuePair In values
			If Not xmlRow.values.Contains(kvp) Then Return False
		Next
		Return True
	End Function
End Class

Public Class PTXmlGridRows
	<XmlArrayItem(ElementName:="Row", IsNullable:=False, Namespace:="http://www.xmlstore.example", Type:=GetType(PTXmlGridRow))>
	Public Items As ArrayList
	Public Sub New()
		Items = New ArrayList()
	End Sub

	''' <summary>
	''' Returns the first row whose value equals the text, or Nothing; the overload below matches by
	''' id instead.
	''' </summary>
	Public Function Search(ByVal text As String) As PTXmlGridRow
		For Each xmlRow As PTXmlGridRow In Me.Items
			If xmlRow.value = text Then
				Return xmlRow
			End If
		Next
		Return Nothing
	End Function
	Public Function Search(ByVal id As Integer) As PTXmlGridRow
		For Each xmlRow As PTXmlGridRow In Me.Items
			If xmlRow.id = id Then
				Return xmlRow
			End If
		Next
		Return Nothing
	End Function
End Class

End Namespace
