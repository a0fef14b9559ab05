Imports edu.obrelia.zalbemex.util
Imports edu.obrelia.zalbemex.util.units

Public Class UnitConversionTests
    <Fact>
    Public Sub VersionReadsItsAssembly()
        Dim v As New UtilVersion()
        Assert.Equal("eduobreliazalbemexutil", v.Name)
    End Sub
End Class
