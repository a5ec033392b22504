' Opens a chart window for a symbol, given either a menu string key or a price-bar duration
' command ID. The string overload maps each known key to its command constant and delegates to the
' ID overload. The ID overload builds the chart form and registers it in the workspace main group
' under a fresh form ID. It then applies dockable settings and displays the form under that same
' ID. The main form shows a wait cursor while this runs, and the cursor is reset on both the
' success and the error path.
Imports Models
Imports Models.Events
Imports ProTrader.Main
Imports ProTrader.Forms
Imports ProTrader.Workspace
Imports ProTrader.Base
Imports PTStrings

Namespace Utilities
    Module PTChartManager

        Public Sub LaunchChart(symbol As String, priceBarDurationStringID As String)

            ' Daily is the default, so any key not matched below, including Nothing, opens a daily
            ' chart.
            Dim priceBarDurationCommandId As Models.PriceBarDurationCommandIDs = PTPresentation.Constants.ConstantsCommand.SHOW_CHART_DAY

            Select Case priceBarDurationStringID
                Case "menu.show.chart.daily.titlecase"
                    priceBarDurationCommandId = PTPresentation.Constants.ConstantsCommand.SHOW_CHART_DAY
                Case "menu.show.chart.fifteen.minutes.titlecase"
                    priceBarDurationCommandId = PTPresentation.Constants.ConstantsCommand.SHOW_CHART_15MINUTES
                Case "menu.show.chart.five.minutes.titlecase"
                    priceBarDurationCommandId = PTPresentation.Constants.ConstantsCommand.SHOW_CHART_5MINUTES
                Case "menu.show.chart.monthly.titlecase"
                    priceBarDurationCommandId = PTPresentation.Constants.ConstantsCommand.SHOW_CHART_MONTH
                Case "menu.show.chart.one.minute.titlecase"
                    priceBarDurationCommandId = PTPresentation.Constants.ConstantsCommand.SHOW_CHART_1MINUTE
                Case "menu.show.chart.sixty.minutes.titlecase"
                    priceBarDurationCommandId = PTPresentation.Constants.ConstantsCommand.SHOW_CHART_60MINUTES
                Case "menu.show.chart.thirty.minutes.titlecase"
                    priceBarDurationCommandId = PTPresentation.Constants.ConstantsCommand.SHOW_CHART_30MINUTES
                Case "menu.show.chart.ticks.titlecase"
                    priceBarDurationCommandId = PTPresentation.Constants.ConstantsCommand.SHOW_CHART_TICKS
                Case "menu.show.chart.two.minutes.titlecase"
                    priceBarDurationCommandId = PTPresentation.Constants.ConstantsCommand.SHOW_CHART_2MINUTES
            End Select

            LaunchChart(symbol, priceBarDurationCommandId)

        End Sub

        Public Sub LaunchChart(symbol As String, priceBarDurationId As Models.PriceBarDurationCommandIDs)

            Try

                Main.Main.mainForm.Cursor = Cursors.WaitCursor
                Dim chartForm As New PTFormChartFX(False, True)
                chartForm.Symbol = symbol
                chartForm.PriceBarDurationID = priceBarDurationId
                ' The ID is taken once and passed to both AddForm and DisplayForm, so the
                ' workspace entry and the displayed form share it.
                Dim formID As Guid = ProTrader.Main.Main.workspace.mainGroup.GetNewFormId()
                ProTrader.Main.Main.workspace.mainGroup.AddForm(chartForm, GetType(PTWorkspaceWinChartFX), formID)
                ProTrader.Main.Main.workspace.mainGroup.SetFormDockableProperties(chartForm)
                Main.Main.mainForm.DisplayForm(chartForm, formID)
                Main.Main.mainForm.Cursor = Cursors.Default

            Catch ex As Exception
                ' The reset in the success path is skipped when an exception is thrown, so it is
                ' repeated here. The error is shown in a message box and not rethrown, and the
                ' caller is not told that the launch failed.
                Main.Main.mainForm.Cursor = Cursors.Default
                Models.Application.ApplicationModel.AppMsgBox.ErrorMsg(ex)
            End Try

        End Sub

    End Module

End Namespace
