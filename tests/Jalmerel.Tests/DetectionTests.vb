Public Class DetectionTests

    <Fact>
    Sub ConvertNMEAToDecimal_LeSudEtLOuestSontNegatifs()
        Assert.Equal(48.1375, Process_exemple.ConvertNMEAToDecimal("4808.250", "N"), 4)
        Assert.Equal(-48.1375, Process_exemple.ConvertNMEAToDecimal("4808.250", "S"), 4)
        Assert.Equal(1.9386, Process_exemple.ConvertNMEAToDecimal("00156.316", "E"), 4)
        Assert.Equal(-1.9386, Process_exemple.ConvertNMEAToDecimal("00156.316", "W"), 4)
    End Sub
End Class
