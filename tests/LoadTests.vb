Public Class LoadTests
    <Fact>
    Sub FormLoadsOriginsAndNationsFromTheServer()
        Ui.Run(Sub()
                   Dim f = Ui.Form
                   Assert.Equal(10, f.cmb_DataOrigin.Items.Count)
                   Assert.Equal("Confirmed and Deaths", f.cmb_DataOrigin.Items(1))
                   Assert.Contains("Canada", f.cmb_Regions.Items.Cast(Of String))
                   Assert.Contains("Korea  South", f.cmb_Regions.Items.Cast(Of String))
                   Assert.Equal(40, f.cmb_Regions.Items.Count)
               End Sub)
    End Sub
End Class
