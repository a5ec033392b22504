Imports FxBPricesInterfaces

Namespace FxBPrices
    Partial Public Class CPricesSettings

        ''' <summary>A stored setting value; one never stored reads 0.</summary>
        Private ReadOnly Property _SettingsData(ByVal settingType As SettingValueTypes, ByVal raw As Boolean) As Double
            Get
                Dim v As Double
                ' The setter calls this getter while already holding mLock; Monitor locks are
                ' reentrant, so taking the same lock again on the same thread does not block.
                SyncLock mLock
                    mSettingsData.TryGetValue(CByte(settingType), v)
                End SyncLock
                Return v
            End Get
        End Property

        ''' <summary>Reads or changes one setting value; a change bumps Version and drops the snapshot.</summary>
        Default Friend Property DefaultCutTime(ByVal settingType As SettingValueTypes) As Double
            Get
                Return _SettingsData(settingType, True)
            End Get
            Set(ByVal value As Double)
                SyncLock mLock
                    ' A setting that was never stored reads 0, so the equality test alone would
                    ' skip a first write of 0. The ContainsKey test makes that first write still
                    ' store the key, drop the snapshot and bump Version. Rewriting a value that is
                    ' already stored and equal changes nothing.
                    If _SettingsData(settingType, True) = value AndAlso mSettingsData.ContainsKey(CByte(settingType)) Then Exit Property
                    mSettingsData(CByte(settingType)) = value
                    ' The next snapshot must be rebuilt so that it includes the new value.
                    mSnapshot = Nothing
                    IncreaseVersionNumber()
                End SyncLock
            End Set
        End Property

    End Class
End Namespace
