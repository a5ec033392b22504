Imports ProTrader.Base
Imports ProTrader.config
Imports Xunit

''' <summary>
''' Settings are written through one PTConfiguration into a new temporary user folder, then read by
''' a second configuration on the same folder, so the values can only come back through Save and
''' Load.
''' </summary>
Public Class PTConfigurationTests
    ''' <summary>The user's settings written by Save come back from Load in a new configuration.</summary>
    <Fact>
    Public Sub SavedConfigurationLoadsBack()
        ' A GUID in the folder name keeps test runs from reading each other's files.
        Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "ptconfig-" & Guid.NewGuid().ToString("N")) & IO.Path.DirectorySeparatorChar
        Dim user As New PTUser With {.ID = "1001"}
        Try
            Dim saved As New PTConfiguration With {.userFolder = folder}
            saved.parameters.language = "fr-FR"
            saved.parameters.remember_user_name = "carla"
            With saved.GetAccountInfo(user).tradingDefaults
                .orderSize = 250000
                .orderMode = Models.OrderMode.One_Click
                .stopLimitGap = 15
                .buyAndSellEnabled = False
                .lotsSizePresets.Add(50000)
            End With
            saved.Save()

            Dim loaded As New PTConfiguration With {.userFolder = folder}
            loaded.Load()
            Assert.Equal("fr-FR", loaded.parameters.language)
            Assert.Equal("carla", loaded.parameters.remember_user_name)
            ' The defaults written through tradingDefaults are read back through
            ' TradingProperties.
            Dim defaults = loaded.GetAccountInfo(user).TradingProperties
            Assert.Equal(250000, defaults.orderSize)
            Assert.Equal(Models.OrderMode.One_Click, defaults.orderMode)
            Assert.Equal(15, defaults.stopLimitGap)
            Assert.False(defaults.buyAndSellEnabled)
            Assert.Equal(New UInteger() {50000}, defaults.lotsSizePresets.ToArray())
            ' GetAccountInfo for the one user is the only account the saved configuration was
            ' given.
            Assert.Single(loaded.Accounts)
        Finally
            ' The Exists check covers a Save that failed before the folder was made.
            If IO.Directory.Exists(folder) Then IO.Directory.Delete(folder, True)
        End Try
    End Sub
End Class
