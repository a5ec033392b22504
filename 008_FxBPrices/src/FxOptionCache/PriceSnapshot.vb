' Keeps one mutable set of price values, price modifiers and descriptive fields, guarded by a
' single lock, with two revision counters that advance whenever the stored data changes. Every
' setter that changes a value drops the lazily built copy returned by GetSnapshot, and price or
' modifier changes also drop the spot-cache dictionary built by BuildSpotCaches. The same data can
' be written to XML by ToXmlNode and read back by LoadXml or ReadXmlNode, either as attributes on
' one element or as child elements, depending on _xmlFormat. ExportXml serialises this object and
' another one in a common format and hands both to a shared merge routine.
Imports FxBPrices
Imports FxBPricesInterfaces
Imports System.Xml


Namespace FxOptionCache
Friend Class PriceSnapshot
    ''' <summary>
    ''' Chooses the shape ToXmlNode writes: child elements when it equals strings, attributes
    ''' otherwise. Copies made by GetSnapshot don't carry it over, so they keep the enum's default.
    ''' </summary>
    Friend _xmlFormat As FxBXMLFormat
    Friend _isDirty As Boolean
    ''' <summary>
    ''' Stored prices keyed by price type; a missing key reads as 0 through the Price property, so
    ''' absent and zero look the same to callers.
    ''' </summary>
    Private _values As Dictionary(Of FxBPricesInterfaces.PriceValueTypes, System.Double)
    ''' <summary>
    ''' Built lazily by BuildSpotCaches and set back to Nothing whenever prices, modifiers or Reset
    ''' change the data, so a non-Nothing value always reflects the current contents.
    ''' </summary>
    Private _spotCaches As Dictionary(Of FxBPricesInterfaces.PriceValueTypes, FxBPrices.CPrices.spotPriceCacheBase)
    ''' <summary>
    ''' Rebate-style adjustments keyed by modifier type; like _values, a missing key reads as 0
    ''' through GetModifier.
    ''' </summary>
    Private _modifiers As Dictionary(Of FxBPricesInterfaces.PriceModifierTypes, System.Double)
    ''' <summary>
    ''' Advances on every change to any field, price or modifier. _modifierRevision advances only on
    ''' price or modifier changes, resets that clear entries, and InvalidateSpotCaches, not on text,
    ''' date or Digits changes.
    ''' </summary>
    Private _valueRevision As Int32 = System.Int32.MinValue
    Private _modifierRevision As Int32 = System.Int32.MinValue
    ''' <summary>
    ''' Cached copy handed out by GetSnapshot; any change through a setter sets it back to Nothing
    ''' so the next call builds a fresh copy.
    ''' </summary>
    Private _snapshot As PriceSnapshot
    Private _quoteTime As System.DateTime
    Private _symbol As String = ""
    Private _valueTime As System.DateTime
    Private _source As String = ""
    Private _comment As String = ""
    Private _digits As Int32
    Private _label As String = ""
    Private _note As String = ""
    ''' <summary>
    ''' One lock for all state. Monitor locks are re-entrant, so methods holding it can call the
    ''' locking setters and getters without deadlocking.
    ''' </summary>
    Private _syncRoot As New Object

    ''' <summary>
    ''' Reset leaves a fresh object with empty dictionaries; QuoteTime and ValueTime differ from the
    ''' default DateTime, so their setters fire and the value revision starts at Int32.MinValue + 2.
    ''' </summary>
    Public Sub New()
        Me.Reset()
    End Sub

    ''' <summary>
    ''' Deep-copies the source's fields and dictionaries under the source's lock so the copy can't
    ''' see a half-applied change; spot caches, the cached snapshot and _xmlFormat aren't copied.
    ''' </summary>
    Private Sub New(ByRef other As PriceSnapshot)
        Me.New()
        SyncLock other._syncRoot
            Me.Label = other.Label
            Me.Note = other.Note
            Me.Comment = other.Comment
            Me.QuoteTime = other.QuoteTime
            Me.ValueTime = other.ValueTime
            Me.Source = other.Source
            Me.Symbol = other.Symbol
            Me.Digits = other.Digits
            ' The setter calls above advanced this copy's own revisions; overwriting them here
            ' makes the copy report exactly the source's revisions at the moment it was taken.
            Me._valueRevision = other._valueRevision
            Me._modifierRevision = other._modifierRevision
            ' New dictionaries are filled entry by entry so later changes to the source's
            ' dictionaries don't show up in the copy.
            Me._values = New Dictionary(Of FxBPricesInterfaces.PriceValueTypes, Double)
            Me._modifiers = New Dictionary(Of FxBPricesInterfaces.PriceModifierTypes, Double)
            For Each de In other._values
                _values.Add(de.Key, de.Value)
            Next
            For Each de In other._modifiers
                Me._modifiers.Add(de.Key, de.Value)
            Next
        End SyncLock
    End Sub


    ''' <summary>
    ''' Dictionaries are replaced and the text and date fields go through their setters. Digits keeps
    ''' its value through a reset; clearing stored prices or modifiers advances both revisions.
    ''' </summary>
    Private Sub Reset()
        ' Called both on construction and from ReadXmlNode while the lock is already held; the
        ' re-entrant lock makes that nested acquisition harmless.
        SyncLock Me._syncRoot
            Me.Label = ""
            Me.Note = ""
            Me.Comment = ""
            ' The zero OLE Automation date is the "unset" marker; ToXmlNode skips any date equal
            ' to it.
            Me.QuoteTime = System.DateTime.FromOADate(0)
            Me.ValueTime = System.DateTime.FromOADate(0)
            Me.Source = ""
            Me.Symbol = ""
            ' Revisions move only if there was something to clear, so resetting an already empty
            ' object doesn't advance either counter for the dictionaries.
            If (Me._values IsNot Nothing AndAlso Me._values.Count > 0) OrElse (Me._modifiers IsNot Nothing AndAlso Me._modifiers.Count > 0) Then
                Me.IncrementModifierRevision()
                Me.IncrementValueRevision()
            End If
            ' Both caches go, because they were built from the data being discarded.
            Me._snapshot = Nothing
            Me._values = New Dictionary(Of FxBPricesInterfaces.PriceValueTypes, System.Double)
            Me._spotCaches = Nothing
            Me._modifiers = New Dictionary(Of FxBPricesInterfaces.PriceModifierTypes, Double)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Returns the same instance to every caller until a change to this object clears _snapshot;
    ''' the copy is a separate object, so later edits here never reach a copy already handed out.
    ''' </summary>
    Friend Function GetSnapshot() As PriceSnapshot
        SyncLock _syncRoot
            ' The private constructor takes this object's lock again inside the one held here,
            ' which the re-entrant lock allows.
            If _snapshot Is Nothing Then
                _snapshot = New PriceSnapshot(Me)
            End If
            Return _snapshot
        End SyncLock
    End Function
    ''' <summary>
    ''' Wraps from Int32.MaxValue to Int32.MinValue instead of adding past the end. After a wrap a
    ''' newer revision is numerically smaller, so only equality tells whether the data changed. For
    ''' example, MaxValue followed by one change gives MinValue.
    ''' </summary>
    Private Sub IncrementValueRevision()
        If Me._valueRevision = System.Int32.MaxValue Then
            Me._valueRevision = System.Int32.MinValue
        Else
            Me._valueRevision += 1
        End If
    End Sub
    Private Sub IncrementModifierRevision()
        If Me._modifierRevision = System.Int32.MaxValue Then
            Me._modifierRevision = System.Int32.MinValue
        Else
            Me._modifierRevision += 1
        End If
    End Sub

    ''' <summary>
    ''' Lets a caller detect change cheaply: read it, and later compare the new reading for
    ''' inequality.
    ''' </summary>
    Friend ReadOnly Property ValueRevision() As System.Int32
        Get
            SyncLock _syncRoot
                Return _valueRevision
            End SyncLock
        End Get
    End Property
    Friend ReadOnly Property ModifierRevision() As System.Int32
        Get
            SyncLock _syncRoot
                Return _modifierRevision
            End SyncLock
        End Get
    End Property

    Friend Property QuoteTime() As System.DateTime
        Get
            SyncLock _syncRoot
                Return _quoteTime
            End SyncLock
        End Get
        Set(ByVal value As System.DateTime)
            SyncLock _syncRoot
                ' Only a real change invalidates the snapshot and advances the revision; assigning
                ' the current value again is a no-op. Every setter below follows this pattern.
                If _quoteTime <> value Then
                    _quoteTime = value
                    _snapshot = Nothing
                    Me.IncrementValueRevision()
                End If
            End SyncLock
        End Set
    End Property
    Friend Property Symbol() As System.String
        Get
            SyncLock _syncRoot
                Return _symbol
            End SyncLock
        End Get
        Set(ByVal value As System.String)
            SyncLock _syncRoot
                If _symbol <> value Then
                    _symbol = value
                    _snapshot = Nothing
                    Me.IncrementValueRevision()
                End If
            End SyncLock
        End Set
    End Property
    Friend Property Label() As System.String
        Get
            SyncLock _syncRoot
                Return _label
            End SyncLock
        End Get
        Set(ByVal value As System.String)
            SyncLock _syncRoot
                If _label <> value Then
                    _label = value
                    _snapshot = Nothing
                    Me.IncrementValueRevision()
                End If
            End SyncLock
        End Set
    End Property
    Friend Property Note() As String
        Get
            SyncLock _syncRoot
                Return _note
            End SyncLock
        End Get
        Set(ByVal value As System.String)
            SyncLock _syncRoot
                If _note <> value Then
                    _note = value
                    _snapshot = Nothing
                    Me.IncrementValueRevision()
                End If
            End SyncLock
        End Set
    End Property
    Friend Property Source() As System.String
        Get
            SyncLock _syncRoot
                Return _source
            End SyncLock
        End Get
        Set(ByVal value As System.String)
            SyncLock _syncRoot
                If _source <> value Then
                    _source = value
                    _snapshot = Nothing
                    Me.IncrementValueRevision()
                End If
            End SyncLock
        End Set
    End Property
    Friend Property ValueTime() As System.DateTime
        Get
            SyncLock _syncRoot
                Return _valueTime
            End SyncLock
        End Get
        Set(ByVal value As System.DateTime)
            SyncLock _syncRoot
                If _valueTime <> value Then
                    _valueTime = value
                    _snapshot = Nothing
                    Me.IncrementValueRevision()
                End If
            End SyncLock
        End Set
    End Property
    Friend Property Comment() As String
        Get
            SyncLock _syncRoot
                Return _comment
            End SyncLock
        End Get
        Set(ByVal value As System.String)
            SyncLock _syncRoot
                If _comment <> value Then
                    _comment = value
                    _snapshot = Nothing
                    Me.IncrementValueRevision()
                End If
            End SyncLock
        End Set
    End Property
    ''' <summary>
    ''' Treated like the other descriptive fields: a change advances only the value revision and not
    ''' the modifier revision. Reset doesn't clear it.
    ''' </summary>
    Friend Property Digits() As Int32
        Get
            SyncLock _syncRoot
                Return _digits
            End SyncLock
        End Get
        Set(ByVal value As Int32)
            SyncLock _syncRoot
                If _digits <> value Then
                    _digits = value
                    _snapshot = Nothing
                    Me.IncrementValueRevision()
                End If
            End SyncLock
        End Set
    End Property

    ''' <summary>
    ''' Fills six price types on first call and returns the stored dictionary itself afterwards. The
    ''' prices argument is read only when the cache is empty, so a later call with a different
    ''' CPrices gets the earlier result until a change or InvalidateSpotCaches clears it.
    ''' </summary>
    Friend Function BuildSpotCaches(ByRef prices As FxBPrices.CPrices) As Dictionary(Of PriceValueTypes, FxBPrices.CPrices.spotPriceCacheBase)
        SyncLock _syncRoot
            ' The cache is rebuilt lazily after any price or modifier change, because those
            ' changes set _spotCaches back to Nothing.
            If _spotCaches Is Nothing Then
                _spotCaches = New Dictionary(Of PriceValueTypes, FxBPrices.CPrices.spotPriceCacheBase)
                _spotCaches(PriceValueTypes.mid) = CreateSpotCache(prices, PriceValueTypes.mid)
                _spotCaches(PriceValueTypes.kerb) = CreateSpotCache(prices, PriceValueTypes.kerb)
                _spotCaches(PriceValueTypes.offer) = CreateSpotCache(prices, PriceValueTypes.offer)
                _spotCaches(PriceValueTypes.bid) = CreateSpotCache(prices, PriceValueTypes.bid)
                _spotCaches(PriceValueTypes.spotref) = CreateSpotCache(prices, PriceValueTypes.spotref)
                _spotCaches(PriceValueTypes.marginterm) = CreateSpotCache(prices, PriceValueTypes.marginterm)
            End If
            Return _spotCaches
        End SyncLock
    End Function
    ''' <summary>
    ''' Forces the next BuildSpotCaches call to rebuild and advances both revisions. The cached
    ''' snapshot is kept, since copies never hold spot caches.
    ''' </summary>
    Friend Sub InvalidateSpotCaches()
        SyncLock _syncRoot
            _spotCaches = Nothing
            Me.IncrementModifierRevision()
            Me.IncrementValueRevision()
        End SyncLock
    End Sub
    ''' <summary>
    ''' Packs the three readings CPrices gives for one price type into one cache entry; runs only
    ''' from BuildSpotCaches, which already holds the lock.
    ''' </summary>
    Private Function CreateSpotCache(ByRef prices As FxBPrices.CPrices, ByVal valueType As PriceValueTypes) As FxBPrices.CPrices.spotPriceCacheBase
        SyncLock _syncRoot
            Return New FxBPrices.CPrices.spotPriceCacheBase( _
                             prices.GetPrice(valueType), _
                             prices.GetBasePrice(valueType), _
                             prices.GetCorePrice(valueType))
        End SyncLock
    End Function
    ''' <summary>
    ''' Default property, so callers can write snapshot(PriceValueTypes.mid). Reading an unset type
    ''' returns 0 rather than throwing.
    ''' </summary>
    Default Friend Property Price(ByVal valueType As PriceValueTypes) As Double
        Get
            SyncLock _syncRoot
                Dim result As Double = 0
                If _values.TryGetValue(valueType, result) Then
                    Return result
                Else
                    Return 0.0R
                End If
            End SyncLock
        End Get
        Set(ByVal value As Double)
            SyncLock _syncRoot
                Dim curValue As Double
                ' A missing key always counts as a change, even when the new value is 0, so the
                ' first assignment of 0 still advances both revisions and stores an entry. Because
                ' NaN compares unequal to itself, assigning NaN over NaN also counts as a change
                ' every time.
                If Not _values.TryGetValue(valueType, curValue) OrElse curValue <> value Then
                    _snapshot = Nothing
                    Me.IncrementModifierRevision()
                    Me.IncrementValueRevision()
                    _values.Item(valueType) = value
                    ' Spot caches are built from prices and modifiers, so any price change makes
                    ' them stale.
                    _spotCaches = Nothing
                End If
            End SyncLock
        End Set
    End Property
    ''' <summary>
    ''' Same missing-means-zero rule as the Price getter.
    ''' </summary>
    Friend Function GetModifier(ByVal modifierType As PriceModifierTypes) As Double
        SyncLock _syncRoot
            Dim result As Double = 0
            If _modifiers.TryGetValue(modifierType, result) Then
                Return result
            Else
                Return 0.0R
            End If
        End SyncLock
    End Function
    Friend Sub SetModifier(ByVal modifierType As PriceModifierTypes, ByVal value As Double)
        SyncLock _syncRoot
            Dim curValue As Double
            ' Same change test as the Price setter: a new key or a different value advances both
            ' revisions and drops both caches.
            If Not _modifiers.TryGetValue(modifierType, curValue) OrElse curValue <> value Then
                _modifiers.Item(modifierType) = value
                Me.IncrementModifierRevision()
                Me.IncrementValueRevision()
                Me._spotCaches = Nothing
                _snapshot = Nothing
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' xml must not be Nothing, as its Length is read directly. An empty string passes Nothing on
    ''' to ReadXmlNode, which then only resets, or does nothing, depending on resetFirst.
    ''' </summary>
    Friend Sub LoadXml(ByVal xml As String, ByVal resetFirst As Boolean)
        SyncLock _syncRoot
            Dim doc As New System.Xml.XmlDocument
            ' Without a resolver the parser doesn't fetch external DTDs or entities named in the
            ' input.
            doc.XmlResolver = Nothing
            Dim node As XmlNode = Nothing
            If xml.Length > 0 Then
                ' A parse error throws here, before ReadXmlNode runs, so malformed input leaves
                ' the object untouched even when resetFirst is True.
                doc.LoadXml(xml)
                If doc.ChildNodes.Count > 0 Then
                    ' The document element is the price node, past any leading declaration or
                    ' comment.
                    node = doc.DocumentElement
                End If
            End If
            ' With resetFirst False the loaded fields are merged over the current ones, and fields
            ' absent from the XML keep their values.
            ReadXmlNode(node, resetFirst)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Builds one element in doc but doesn't attach it; the caller decides where it goes. Fields
    ''' still at their unset value (empty text, zero date, 0 digits, zero price or modifier) are
    ''' left out, so a zero never appears in the output.
    ''' </summary>
    Friend Function ToXmlNode(ByRef doc As System.Xml.XmlDocument) As System.Xml.XmlNode
        SyncLock _syncRoot
            Dim result As XmlNode = Nothing
            Try
                ' Element form: each field becomes a child element under an element named
                ' PriceElementName.
                If _xmlFormat = FxBXMLFormat.strings Then
                    result = modSharedFunctions.CreateElement(doc, modSharedFunctions.PriceElementName)
                    If Me.Label.Length > 0 Then
                        modSharedFunctions.AppendTextElement(doc, result, modSharedFunctions.ElemLabel, Me.Label)
                    End If
                    If Me.Note.Length > 0 Then
                        modSharedFunctions.AppendTextElement(doc, result, modSharedFunctions.ElemNote, Me.Note)
                    End If
                    If Me.Comment.Length > 0 Then
                        modSharedFunctions.AppendTextElement(doc, result, modSharedFunctions.ElemComment, Me.Comment)
                    End If
                    If Me.QuoteTime <> System.DateTime.FromOADate(0) Then
                        modSharedFunctions.AppendTextElement(doc, result, modSharedFunctions.ElemQuoteTime, modSharedFunctions.FormatDateKey(Me.QuoteTime))
                    End If
                    If Me.ValueTime <> System.DateTime.FromOADate(0) Then
                        modSharedFunctions.AppendTextElement(doc, result, modSharedFunctions.ElemValueTime, modSharedFunctions.FormatDateKey(Me.ValueTime))
                    End If
                    If Me.Source.Length > 0 Then
                        modSharedFunctions.AppendTextElement(doc, result, modSharedFunctions.ElemSource, Me.Source)
                    End If
                    If Me.Symbol.Length > 0 Then
                        modSharedFunctions.AppendTextElement(doc, result, modSharedFunctions.ElemSymbol, Me.Symbol)
                    End If
                    If Me.Digits <> 0 Then
                        modSharedFunctions.AppendTextElement(doc, result, modSharedFunctions.ElemDigits, CStr(Me.Digits))
                    End If
                    If Me.Price(PriceValueTypes.mid) <> 0.0R Then
                        modSharedFunctions.AppendNumberElement(doc, result, modSharedFunctions.ElemMid, Me.Price(PriceValueTypes.mid))
                    End If
                    If Me.Price(PriceValueTypes.offer) <> 0.0R Then
                        modSharedFunctions.AppendNumberElement(doc, result, modSharedFunctions.ElemOffer, Me.Price(PriceValueTypes.offer))
                    End If
                    If Me.Price(PriceValueTypes.bid) <> 0.0R Then
                        modSharedFunctions.AppendNumberElement(doc, result, modSharedFunctions.ElemBid, Me.Price(PriceValueTypes.bid))
                    End If
                    If Me.Price(PriceValueTypes.marginterm) <> 0.0R Then
                        modSharedFunctions.AppendNumberElement(doc, result, modSharedFunctions.ElemMarginTerm, Me.Price(PriceValueTypes.marginterm))
                    End If
                    If Me.Price(PriceValueTypes.spotref) <> 0.0R Then
                        modSharedFunctions.AppendNumberElement(doc, result, modSharedFunctions.ElemSpotRef, Me.Price(PriceValueTypes.spotref))
                    End If
                    If Me.Price(PriceValueTypes.kerb) <> 0.0R Then
                        modSharedFunctions.AppendNumberElement(doc, result, modSharedFunctions.ElemKerb, Me.Price(PriceValueTypes.kerb))
                    End If
                    ' Only eight price types and two modifiers are written, in both forms.
                    If Me.Price(PriceValueTypes.quantity) <> 0.0R Then
                        modSharedFunctions.AppendNumberElement(doc, result, modSharedFunctions.ElemQuantity, Me.Price(PriceValueTypes.quantity))
                    End If
                    If Me.Price(PriceValueTypes.deltapc_bid) <> 0.0R Then
                        modSharedFunctions.AppendNumberElement(doc, result, modSharedFunctions.ElemDeltaPcBid, Me.Price(PriceValueTypes.deltapc_bid))
                    End If
                    ' Modifiers are written beside the prices with no separate grouping, so a
                    ' reader tells them apart only by name.
                    If GetModifier(PriceModifierTypes.OfferRebatePc) <> 0.0R Then
                        modSharedFunctions.AppendNumberElement(doc, result, modSharedFunctions.ElemOfferRebatePc, GetModifier(PriceModifierTypes.OfferRebatePc))
                    End If
                    If GetModifier(PriceModifierTypes.BidrebatePc) <> 0.0R Then
                        modSharedFunctions.AppendNumberElement(doc, result, modSharedFunctions.ElemBidRebatePc, GetModifier(PriceModifierTypes.BidrebatePc))
                    End If
                Else
                    ' Attribute form: the same fields, with the same omission rules, become
                    ' attributes of an element named PriceNodeName.
                    result = modSharedFunctions.CreateElement(doc, modSharedFunctions.PriceNodeName)
                    If Me.Label.Length > 0 Then
                        modSharedFunctions.SetAttribute(result, modSharedFunctions.AttrLabel, Me.Label)
                    End If
                    If Me.Note.Length > 0 Then
                        modSharedFunctions.SetAttribute(result, modSharedFunctions.AttrNote, Me.Note)
                    End If
                    If Me.Comment.Length > 0 Then
                        modSharedFunctions.SetAttribute(result, modSharedFunctions.AttrComment, Me.Comment)
                    End If
                    If Me.QuoteTime <> System.DateTime.FromOADate(0) Then
                        modSharedFunctions.SetAttribute(result, modSharedFunctions.AttrQuoteTime, modSharedFunctions.FormatDateKey(Me.QuoteTime))
                    End If
                    If Me.ValueTime <> System.DateTime.FromOADate(0) Then
                        modSharedFunctions.SetAttribute(result, modSharedFunctions.AttrValueTime, modSharedFunctions.FormatDateKey(Me.ValueTime))
                    End If
                    If Me.Source.Length > 0 Then
                        modSharedFunctions.SetAttribute(result, modSharedFunctions.AttrSource, Me.Source)
                    End If
                    If Me.Symbol.Length > 0 Then
                        modSharedFunctions.SetAttribute(result, modSharedFunctions.AttrSymbol, Me.Symbol)
                    End If
                    If Me.Digits <> 0 Then
                        modSharedFunctions.SetAttribute(result, modSharedFunctions.AttrDigits, Me.Digits)
                    End If
                    If Me.Price(PriceValueTypes.mid) <> 0.0R Then
                        modSharedFunctions.SetAttribute(result, modSharedFunctions.AttrMid, Me.Price(PriceValueTypes.mid))
                    End If
                    If Me.Price(PriceValueTypes.offer) <> 0.0R Then
                        modSharedFunctions.SetAttribute(result, modSharedFunctions.AttrOffer, Me.Price(PriceValueTypes.offer))
                    End If
                    If Me.Price(PriceValueTypes.bid) <> 0.0R Then
                        modSharedFunctions.SetAttribute(result, modSharedFunctions.AttrBid, Me.Price(PriceValueTypes.bid))
                    End If
                    If Me.Price(PriceValueTypes.marginterm) <> 0.0R Then
                        modSharedFunctions.SetAttribute(result, modSharedFunctions.AttrMarginTerm, Me.Price(PriceValueTypes.marginterm))
                    End If
                    If Me.Price(PriceValueTypes.spotref) <> 0.0R Then
                        modSharedFunctions.SetAttribute(result, modSharedFunctions.AttrSpotRef, Me.Price(PriceValueTypes.spotref))
                    End If
                    If Me.Price(PriceValueTypes.kerb) <> 0.0R Then
                        modSharedFunctions.SetAttribute(result, modSharedFunctions.AttrKerb, Me.Price(PriceValueTypes.kerb))
                    End If
                    If Me.Price(PriceValueTypes.quantity) <> 0.0R Then
                        modSharedFunctions.SetAttribute(result, modSharedFunctions.AttrQuantity, Me.Price(PriceValueTypes.quantity))
                    End If
                    If Me.Price(PriceValueTypes.deltapc_bid) <> 0.0R Then
                        modSharedFunctions.SetAttribute(result, modSharedFunctions.AttrDeltaPcBid, Me.Price(PriceValueTypes.deltapc_bid))
                    End If
                    If GetModifier(PriceModifierTypes.OfferRebatePc) <> 0.0R Then
                        modSharedFunctions.SetAttribute(result, modSharedFunctions.AttrOfferRebatePc, GetModifier(PriceModifierTypes.OfferRebatePc))
                    End If
                    If GetModifier(PriceModifierTypes.BidrebatePc) <> 0.0R Then
                        modSharedFunctions.SetAttribute(result, modSharedFunctions.AttrBidRebatePc, GetModifier(PriceModifierTypes.BidrebatePc))
                    End If
                End If
            Catch ex As Exception

            End Try
            Return result
        End SyncLock
    End Function

    ''' <summary>
    ''' Both sides are serialised in this object's format so the two trees have the same shape
    ''' before MergeXmlDocuments combines them. Only this object's lock is held; other's ToXmlNode
    ''' takes its own lock.
    ''' </summary>
    Friend Function ExportXml(ByRef other As PriceSnapshot) As XmlNode
        SyncLock Me._syncRoot
            Dim sdoc As New XmlDocument
            Dim rdoc As New XmlDocument
            ' other's format is switched temporarily and restored after the merge, so other's
            ' later serialisation keeps its own setting.
            Dim savedFormat As FxBXMLFormat = other._xmlFormat
            other._xmlFormat = Me._xmlFormat
            ' Each tree goes into its own XmlDocument because ToXmlNode creates nodes owned by the
            ' document it is given.
            sdoc.AppendChild(Me.ToXmlNode(sdoc))
            rdoc.AppendChild(other.ToXmlNode(rdoc))
            Dim result As XmlNode = modSharedFunctions.MergeXmlDocuments(sdoc, rdoc)
            other._xmlFormat = savedFormat
            Return result
        End SyncLock
    End Function

    ''' <summary>
    ''' Applies every recognised field through the normal setters, so each one changes revisions and
    ''' caches only if its value differs. Unrecognised attribute and element names are skipped.
    ''' </summary>
    Friend Sub ReadXmlNode(ByRef node As XmlNode, ByVal resetFirst As Boolean)
        SyncLock _syncRoot
            If resetFirst Then
                ' Runs before the null check, so passing Nothing with resetFirst True just clears
                ' the object.
                Me.Reset()
            End If
            If node IsNot Nothing Then
                ' Attributes are read only from an element named PriceNodeName, the attribute
                ' form's root; other roots skip straight to the child-element loop.
                If node.Name = modSharedFunctions.PriceNodeName Then
                    For Each attr As XmlAttribute In node.Attributes
                        Select Case attr.Name
                            Case modSharedFunctions.AttrLabel : Me.Label = attr.Value
                            Case modSharedFunctions.AttrNote : Me.Note = attr.Value
                            Case modSharedFunctions.AttrComment : Me.Comment = attr.Value
                            Case modSharedFunctions.AttrQuoteTime : Me.QuoteTime = modSharedFunctions.ParseDateString(attr.Value)
                            Case modSharedFunctions.AttrValueTime : Me.ValueTime = modSharedFunctions.ParseDateString(attr.Value)
                            Case modSharedFunctions.AttrSource : Me.Source = attr.Value
                            Case modSharedFunctions.AttrSymbol : Me.Symbol = attr.Value
                            Case modSharedFunctions.AttrDigits : Me.Digits = modSharedFunctions.ParseInt32Safe(attr.Value)
                            Case modSharedFunctions.AttrMid : Me.Price(PriceValueTypes.mid) = modSharedFunctions.ParseDoubleOrDefault(attr.Value, 0.0R)
                            Case modSharedFunctions.AttrOffer : Me.Price(PriceValueTypes.offer) = modSharedFunctions.ParseDoubleOrDefault(attr.Value, 0.0R)
                            Case modSharedFunctions.AttrBid : Me.Price(PriceValueTypes.bid) = modSharedFunctions.ParseDoubleOrDefault(attr.Value, 0.0R)
                            Case modSharedFunctions.AttrMarginTerm : Me.Price(PriceValueTypes.marginterm) = modSharedFunctions.ParseDoubleOrDefault(attr.Value, 0.0R)
                            Case modSharedFunctions.AttrSpotRef : Me.Price(PriceValueTypes.spotref) = modSharedFunctions.ParseDoubleOrDefault(attr.Value, 0.0R)
                            Case modSharedFunctions.AttrKerb : Me.Price(PriceValueTypes.kerb) = modSharedFunctions.ParseDoubleOrDefault(attr.Value, 0.0R)
                            Case modSharedFunctions.AttrQuantity : Me.Price(PriceValueTypes.quantity) = modSharedFunctions.ParseDoubleOrDefault(attr.Value, 0.0R)
                            Case modSharedFunctions.AttrDeltaPcBid : Me.Price(PriceValueTypes.deltapc_bid) = modSharedFunctions.ParseDoubleOrDefault(attr.Value, 0.0R)
                            Case modSharedFunctions.AttrOfferRebatePc : Me.SetModifier(PriceModifierTypes.OfferRebatePc, modSharedFunctions.ParseDoubleOrDefault(attr.Value, 0.0R))
                            Case modSharedFunctions.AttrBidRebatePc : Me.SetModifier(PriceModifierTypes.BidrebatePc, modSharedFunctions.ParseDoubleOrDefault(attr.Value, 0.0R))
                            ' Open, High, Low and Close are accepted only as attributes; the
                            ' element loop has no cases for them.
                            Case modSharedFunctions.AttrOpen : Me.Price(PriceValueTypes.Open) = modSharedFunctions.ParseDoubleOrDefault(attr.Value, 0.0R)
                            Case modSharedFunctions.AttrHigh : Me.Price(PriceValueTypes.High) = modSharedFunctions.ParseDoubleOrDefault(attr.Value, 0.0R)
                            Case modSharedFunctions.AttrLow : Me.Price(PriceValueTypes.Low) = modSharedFunctions.ParseDoubleOrDefault(attr.Value, 0.0R)
                            Case modSharedFunctions.AttrClose : Me.Price(PriceValueTypes.Close) = modSharedFunctions.ParseDoubleOrDefault(attr.Value, 0.0R)
                        End Select
                    Next
                End If
                ' Child elements are read whatever the root's name, and after the attributes, so
                ' an element overrides an attribute for the same field. Repeated names are applied
                ' in order, and the last one wins.
                For Each child As XmlNode In node.ChildNodes
                    Select Case child.Name
                        Case modSharedFunctions.ElemLabel : Me.Label = child.InnerText
                        Case modSharedFunctions.ElemNote : Me.Note = child.InnerText
                        Case modSharedFunctions.ElemComment : Me.Comment = child.InnerText
                        Case modSharedFunctions.ElemQuoteTime : Me.QuoteTime = modSharedFunctions.ParseDateString(child.InnerText)
                        Case modSharedFunctions.ElemValueTime : Me.ValueTime = modSharedFunctions.ParseDateString(child.InnerText)
                        Case modSharedFunctions.ElemSource : Me.Source = child.InnerText
                        Case modSharedFunctions.ElemSymbol : Me.Symbol = child.InnerText
                        Case modSharedFunctions.ElemDigits : Me.Digits = modSharedFunctions.ParseInt32Safe(child.InnerText)
                        Case modSharedFunctions.ElemMid : Me.Price(PriceValueTypes.mid) = modSharedFunctions.ParseDoubleOrDefault(child.InnerText, 0.0R)
                        Case modSharedFunctions.ElemOffer : Me.Price(PriceValueTypes.offer) = modSharedFunctions.ParseDoubleOrDefault(child.InnerText, 0.0R)
                        Case modSharedFunctions.ElemBid : Me.Price(PriceValueTypes.bid) = modSharedFunctions.ParseDoubleOrDefault(child.InnerText, 0.0R)
                        Case modSharedFunctions.ElemMarginTerm : Me.Price(PriceValueTypes.marginterm) = modSharedFunctions.ParseDoubleOrDefault(child.InnerText, 0.0R)
                        Case modSharedFunctions.ElemSpotRef : Me.Price(PriceValueTypes.spotref) = modSharedFunctions.ParseDoubleOrDefault(child.InnerText, 0.0R)
                        Case modSharedFunctions.ElemKerb : Me.Price(PriceValueTypes.kerb) = modSharedFunctions.ParseDoubleOrDefault(child.InnerText, 0.0R)
                        Case modSharedFunctions.ElemQuantity : Me.Price(PriceValueTypes.quantity) = modSharedFunctions.ParseDoubleOrDefault(child.InnerText, 0.0R)
                        Case modSharedFunctions.ElemDeltaPcBid : Me.Price(PriceValueTypes.deltapc_bid) = modSharedFunctions.ParseDoubleOrDefault(child.InnerText, 0.0R)
                        Case modSharedFunctions.ElemOfferRebatePc : Me.SetModifier(PriceModifierTypes.OfferRebatePc, modSharedFunctions.ParseDoubleOrDefault(child.InnerText, 0.0R))
                        Case modSharedFunctions.ElemBidRebatePc : Me.SetModifier(PriceModifierTypes.BidrebatePc, modSharedFunctions.ParseDoubleOrDefault(child.InnerText, 0.0R))
                    End Select
                Next
            End If
        End SyncLock
    End Sub

End Class
End Namespace
