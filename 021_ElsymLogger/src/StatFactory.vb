''' <summary>
''' Handed to a scheduler by its creator (SynchronizerNS.FxBThreadPoolScheduler); callers use no member of it.
''' </summary>
Public Class StatFactory
End Class
