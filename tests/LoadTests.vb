<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Checks the form at startup: its title, the ten data origins in their order, and that origin 0
''' offers the distinct nations of the confirmed file.
''' </summary>
Public Class LoadTests
    <Fact>
    Sub FormLoadsTheDataOriginsAndTheNationsFromTheServer()
        Dim nations = Ui.Csv("confirmed_global.csv").Skip(1).Select(Function(r) r(1).Replace(",", " ")).Distinct
        Ui.Run(Sub()
                   Dim f = Ui.Form
                   Assert.StartsWith("EldaDor 1.0", f.Text)
                   f.cmb_DataOrigin.SelectedIndex = 0
                   Assert.Equal({"Nations", "Confirmed and Deaths", "Confirmed and Incr", "Deaths and Increments", "Italia", "Regioni",
                                 "Province", "Casi e Decessi", "Casi e Incrementi", "Decessi e Incrementi"}, f.cmb_DataOrigin.Items.Cast(Of String))
                   ' Both sides are sorted, so only the set of names is compared, not the box's
                   ' own order.
                   Assert.Equal(nations.OrderBy(Function(n) n), f.cmb_Regions.Items.Cast(Of String).OrderBy(Function(n) n))
               End Sub)
    End Sub
End Class
