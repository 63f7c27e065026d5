Imports System.ComponentModel
Imports System.ComponentModel.Design

''' <summary>
''' Checks that the panel's licence is granted at run time with a fixed key and refused once the
''' licence context is swapped for a design-time one.
''' </summary>
Public Class LicenseTests

    <Fact>
    Public Sub LicenceAtRunTimeOnly()
        Assert.Equal("Bellevia UltimatePanel at Runtime", LicenseManager.Validate(GetType(UltimatePanel), New UltimatePanel).LicenseKey)

        ' At design time a licence needs the key file, and none is made.
        Dim saved As LicenseContext = LicenseManager.CurrentContext
        LicenseManager.CurrentContext = New DesigntimeLicenseContext
        Try
            Dim licence As License = Nothing
            Assert.False(LicenseManager.IsValid(GetType(UltimatePanel), New UltimatePanel, licence))
            Assert.Null(licence)
        Finally
            ' Restoring in Finally keeps a failed assertion from leaving every later test under
            ' design-time licensing.
            LicenseManager.CurrentContext = saved
        End Try
    End Sub

End Class
