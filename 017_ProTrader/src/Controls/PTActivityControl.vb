' Drives an activity indicator that shows frames from an ImageList according to network traffic.
' Callers report each traffic period through TrafficStarts and TrafficEnds, which record start
' times and add up durations per traffic kind in a PTInterval. After StartAnimation, a background
' STA thread wakes every refreshRate milliseconds and asks the interval which kind dominated. It
' then advances a frame counter inside that kind's index range, queues the frame to the UI thread
' and clears the added-up durations. Range sizes and validation are computed once when the thread
' starts, so index properties and images should be set before StartAnimation.
Imports EvtaTro.ProTrader.Model.Interfaces
Namespace Controls
''' <summary>
''' Shows one image from the list at a time, chosen by which traffic kind was most active since the
''' previous tick; a background thread picks the image and the UI thread shows it.
''' </summary>
Public Class PTActivityControl
#Region "private variables"
    ''' <summary>
    ''' Image list positions per traffic kind: a single frame for none, and inclusive First..Last
    ''' ranges for the other three kinds, which the thread method cycles through.
    ''' </summary>
    Private mIndexNone As Integer
    Private mIndexDownloadFirst As Integer
    Private mIndexDownloadLast As Integer
    Private mIndexUploadFirst As Integer
    Private mIndexUploadLast As Integer
    Private mIndexUploadDownloadFirst As Integer
    Private mIndexUploadDownloadLast As Integer
    ''' <summary>
    ''' Milliseconds the thread sleeps between ticks; zero or negative becomes 500 when the thread
    ''' starts.
    ''' </summary>
    Private mRefreshRate As Integer
    ''' <summary>
    ''' Last reported traffic kind; only its value at thread start seeds the thread's state, and
    ''' later ticks use PTInterval instead.
    ''' </summary>
    Private mTrafficType As ProTrader.Base.PTInternet.PTTraffic

    Private mThread As System.Threading.Thread
    Private mThreadMethod As System.Threading.ThreadStart
    ''' <summary>
    ''' Loop condition of the thread method; cleared by StopAnimation.
    ''' </summary>
    Private mRunning As Boolean
    Private mImageList As New ImageList
    ''' <summary>
    ''' Image index chosen on the latest tick; written by the background thread.
    ''' </summary>
    Private mCurrentIndex As Integer
    ''' <summary>
    ''' Durations per kind between ticks; written by TrafficStarts and TrafficEnds on the caller's
    ''' thread, and read and reset by the background thread.
    ''' </summary>
    Private mInterval As New PTInterval

    Private mMsgBox As IMessageBox
#End Region

    Public Sub New()
        InitializeComponent()
        InitializeActivityControl()
    End Sub

#Region "Properties"

    Public Property indexNone() As Integer
        Get
            Return mIndexNone
        End Get
        Set(ByVal value As Integer)
            mIndexNone = value
        End Set
    End Property
    Public Property indexDonwloadFirst() As Integer
        Get
            Return mIndexDownloadFirst
        End Get
        Set(ByVal value As Integer)
            mIndexDownloadFirst = value
        End Set
    End Property
    Public Property indexDonwloadLast() As Integer
        Get
            Return mIndexDownloadLast
        End Get
        Set(ByVal value As Integer)
            mIndexDownloadLast = value
        End Set
    End Property
    Public Property indexUploadFirst() As Integer
        Get
            Return mIndexUploadFirst
        End Get
        Set(ByVal value As Integer)
            mIndexUploadFirst = value
        End Set
    End Property
    Public Property indexUploadLast() As Integer
        Get
            Return mIndexUploadLast
        End Get
        Set(ByVal value As Integer)
            mIndexUploadLast = value
        End Set
    End Property
    Public Property indexUploaDownloadFirst() As Integer
        Get
            Return mIndexUploadDownloadFirst
        End Get
        Set(ByVal value As Integer)
            mIndexUploadDownloadFirst = value
        End Set
    End Property
    Public Property indexUploadDonwloadLast() As Integer
        Get
            Return mIndexUploadDownloadLast
        End Get
        Set(ByVal value As Integer)
            mIndexUploadDownloadLast = value
        End Set
    End Property
    Public Property refreshRate() As Integer
        Get
            Return mRefreshRate
        End Get
        Set(ByVal value As Integer)
            mRefreshRate = value
        End Set
    End Property


#End Region
#Region "Internal Classes"
    ''' <summary>
    ''' Keeps a start time and a running total, in Date ticks of 100 nanoseconds, for each traffic
    ''' kind. Started stamps a start, Ended adds the time since that stamp, GetMostActive compares
    ''' the totals, and Reset zeroes the totals but leaves the start times, so a period that began
    ''' before a reset still adds its whole length when it ends.
    ''' </summary>
    Private Class PTInterval
#Region "private variables"
        Private mTimeNone As Long
        Private mTimeDownloading As Long
        Private mTimeUploading As Long
        Private mTimeUploadingDownloading As Long

        Private mStartedNone As Date
        Private mStartedDown As Date
        Private mStartedUp As Date
        Private mStartedUpDown As Date
#End Region
#Region "Public Methods"
#Region " Starting "
        Public Sub New()
        End Sub

        Public Sub Started(ByVal traffic As ProTrader.Base.PTInternet.PTTraffic)
            Select Case traffic
                Case Base.PTInternet.PTTraffic.downloading
                    mStartedDown = Now
                Case Base.PTInternet.PTTraffic.none
                    mStartedNone = Now
                Case Base.PTInternet.PTTraffic.uploading
                    mStartedUp = Now
                Case Base.PTInternet.PTTraffic.uploadingDownloading
                    mStartedUpDown = Now
            End Select
        End Sub
#End Region
#Region " Ending "
        Public Sub Ended(ByVal traffic As ProTrader.Base.PTInternet.PTTraffic)
            Dim endTime As Date = Now
            Select Case traffic
                Case Base.PTInternet.PTTraffic.downloading
                    mTimeDownloading += endTime.Ticks - mStartedDown.Ticks
                Case Base.PTInternet.PTTraffic.none
                    mTimeNone += endTime.Ticks - mStartedNone.Ticks
                Case Base.PTInternet.PTTraffic.uploading
                    mTimeUploading += endTime.Ticks - mStartedUp.Ticks
                Case Base.PTInternet.PTTraffic.uploadingDownloading
                    mTimeUploadingDownloading += endTime.Ticks - mStartedUpDown.Ticks
            End Select
        End Sub
#End Region
        Public Sub Reset()
            mTimeNone = 0
            mTimeDownloading = 0
            mTimeUploading = 0
            mTimeUploadingDownloading = 0
        End Sub
        ''' <summary>
        ''' Any uploading-and-downloading time wins outright. Otherwise none is returned when both
        ''' download and upload totals are zero, whatever the idle total, and a tie between nonzero
        ''' totals goes to uploading. Example: download 3, upload 3 gives uploading; download 4,
        ''' upload 3 gives downloading.
        ''' </summary>
        Public Function GetMostActive() As ProTrader.Base.PTInternet.PTTraffic
            If mTimeUploadingDownloading > 0 Then
                Return ProTrader.Base.PTInternet.PTTraffic.uploadingDownloading
            Else
                If mTimeDownloading = 0 And mTimeUploading = 0 Then
                    Return ProTrader.Base.PTInternet.PTTraffic.none
                Else
                    If mTimeDownloading > mTimeUploading Then
                        Return ProTrader.Base.PTInternet.PTTraffic.downloading
                    Else
                        Return ProTrader.Base.PTInternet.PTTraffic.uploading
                    End If
                End If
            End If
        End Function
#End Region
    End Class
#End Region
#Region "Public Methods"
    ''' <summary>
    ''' A Thread object can be started only once, so a second call throws ThreadStateException.
    ''' </summary>
    Sub StartAnimation()
        mRunning = True
        mThread.Start()
    End Sub
    Public Sub StopAnimation()
        mRunning = False
        mThread.Abort()
    End Sub
    ''' <summary>
    ''' Replaces the whole image list; frame indexes are positions in it, and validation reads its
    ''' count when the thread starts.
    ''' </summary>
    Public Sub SetImages(ByRef images As ImageList)
        mImageList = images
    End Sub
    ''' <summary>
    ''' Stamps the start of a traffic period; the matching TrafficEnds call adds its duration to the
    ''' current tick's totals.
    ''' </summary>
    Public Sub TrafficStarts(ByVal traffic As ProTrader.Base.PTInternet.PTTraffic)
        mTrafficType = traffic
        mInterval.Started(traffic)

    End Sub
    ''' <summary>
    ''' The duration is credited to the kind passed in, while the stored kind always goes back to
    ''' none.
    ''' </summary>
    Public Sub TrafficEnds(ByVal traffic As ProTrader.Base.PTInternet.PTTraffic)
        mTrafficType = ProTrader.Base.PTInternet.PTTraffic.none
        mInterval.Ended(traffic)
    End Sub
#End Region
#Region "Private Methods"
    Private Sub InitializeActivityControl()
        ' The thread is created once here and started by StartAnimation; its apartment state has
        ' to be set before it starts.
        mThreadMethod = New Threading.ThreadStart(AddressOf ActivityThreadMethod)
        mThread = New Threading.Thread(mThreadMethod)
        mThread.SetApartmentState(Threading.ApartmentState.STA)
        mThread.Name = "ProTrader.ActivityIndicator"
        Text = ""
        BackgroundImage = Nothing
        mInterval.Reset()
    End Sub
    ''' <summary>
    ''' Only reports an index below zero or at or beyond the image count, and only when a message
    ''' box is set; the index is not changed and the loop still uses it.
    ''' </summary>
    Private Sub ValidateIndex(ByVal index As Integer, ByVal name As String)
        If index < 0 Then
            If mMsgBox IsNot Nothing Then
                mMsgBox.DebugMsg(Nothing, "PTActivityControl: index '" & name & "' is not defined")
            End If
        End If
        If index >= mImageList.Images.Count Then
            If mMsgBox IsNot Nothing Then
                mMsgBox.DebugMsg(Nothing, "PTActivityControl: invalid value '" & index & "' for " & name)
            End If
        End If
    End Sub
#End Region
#Region "Thread Method"
    Private Sub ActivityThreadMethod()
        Dim downImagesCount As Integer
        Dim upImagesCount As Integer
        Dim uploadDownloadCount As Integer
        Dim index As Integer
        Dim activeState As ProTrader.Base.PTInternet.PTTraffic
        Dim threadState As ProTrader.Base.PTInternet.PTTraffic
        ' Starts at -1, so the first tick assigns an image unless the chosen index is also -1.
        Dim currentIndex As Integer = -1
        ' Range sizes are inclusive: First 2 and Last 5 give 4 frames.
        downImagesCount = mIndexDownloadLast - mIndexDownloadFirst + 1
        upImagesCount = indexUploadLast - mIndexUploadFirst + 1
        uploadDownloadCount = indexUploadDonwloadLast - mIndexUploadDownloadFirst + 1

        '' validation
        ValidateIndex(mIndexNone, "none")
        ValidateIndex(mIndexDownloadFirst, "downloadFirst")
        ValidateIndex(mIndexDownloadLast, "downloadLast")
        ValidateIndex(mIndexUploadFirst, "uploadFirst")
        ValidateIndex(mIndexUploadLast, "uploadLast")
        ValidateIndex(mIndexUploadDownloadFirst, "uploadDownloadFirst")
        ValidateIndex(mIndexUploadDownloadLast, "uploadDownloadLast")

        '' default values
        index = -1
        activeState = mTrafficType
        threadState = mTrafficType
        If mRefreshRate <= 0 Then mRefreshRate = 500
        ' Each tick sees only durations credited since the previous tick, because the totals are
        ' reset just before sleeping.
        While mRunning
            '' starts animation
            activeState = mInterval.GetMostActive()
            ' A change of kind restarts the counter, and the increment that follows makes the
            ' first frame shown First+1. With download First 2 and Last 5, ticks show 3, 4 and 5,
            ' then the counter reaches 4, wraps to 0 and shows 2. On the first tick, if the kind
            ' matches the seeded state, the counter goes from -1 to 0 and shows First.
            If Not threadState = activeState Then index = 0
            index += 1

            '' figure out which image 
            Select Case activeState
                Case ProTrader.Base.PTInternet.PTTraffic.none
                    '' none
                    mCurrentIndex = mIndexNone
                Case ProTrader.Base.PTInternet.PTTraffic.downloading
                    '' Download
                    If index >= downImagesCount Then index = 0
                    mCurrentIndex = mIndexDownloadFirst + index
                Case ProTrader.Base.PTInternet.PTTraffic.uploadingDownloading
                    '' UploadingDownloading
                    If index >= uploadDownloadCount Then index = 0
                    mCurrentIndex = mIndexUploadDownloadFirst + index
                ' Covers uploading and any other value.
                Case Else
                    '' Uploading
                    If index >= upImagesCount Then index = 0
                    mCurrentIndex = mIndexUploadFirst + index
            End Select

            ' Only reassigns the image when the frame differs, so an idle state does not set the
            ' same image every tick. Once the control has a handle the frame is set on the UI thread.
            If Not currentIndex = mCurrentIndex Then
                ' Copied into a local so the queued delegate shows this tick's frame even if
                ' mCurrentIndex changes before the delegate runs.
                Dim frame As Integer = mCurrentIndex
                Dim showFrame As MethodInvoker = Sub()
                                                     Me.BackgroundImage = Nothing
                                                     Me.BackgroundImage = mImageList.Images(frame)
                                                 End Sub
                If Me.InvokeRequired Then Me.BeginInvoke(showFrame) Else showFrame()
            End If

            threadState = activeState
            currentIndex = mCurrentIndex

            mInterval.Reset()
            Threading.Thread.Sleep(mRefreshRate)
        End While
    End Sub
#End Region
End Class
End Namespace
