' Supplies licenses for a component through the .NET licensing model. At runtime every request
' with a context gets a license. At design time a license is issued only when the first line of a
' key file at a fixed path matches the expected text. Otherwise Nothing is returned.
Imports System.ComponentModel

Public Class UltimateLicenseProvider
    Inherits LicenseProvider

    Protected Overridable Function IsKeyValid(ByVal key As String, ByVal type As Type) As Boolean
        ' The whole key must equal one fixed text exactly, and the type argument is not used. A
        ' null key, as ReadLine gives for an empty file, fails.
        If Not key Is Nothing AndAlso key = "Bellevia UltimatePanel server control for ASP.NET is a licensed component. Copying this file is strictly prohibited. Visit www.bellevia.com to purchase a new license." Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Overrides Function GetLicense(ByVal context As LicenseContext, ByVal type As Type, ByVal instance As Object, ByVal allowExceptions As Boolean) As License
        Dim lic As UltimateLicense = Nothing
        If Not context Is Nothing Then
            If context.UsageMode = LicenseUsageMode.Runtime Then
                lic = New UltimateLicense(Me, "Bellevia UltimatePanel at Runtime")
            Else
                ' Only the first line of the file is read, so a missing file or a mismatched line
                ' leaves lic as Nothing.
                Dim pathKey As String = "C:\Program Files\Common Files\Bellevia WebControls\UltimatePanel.lic"
                If System.IO.File.Exists(pathKey) Then
                    Dim key As String
                    Dim reader As System.IO.StreamReader = New System.IO.StreamReader(pathKey)
                    key = reader.ReadLine
                    reader.Close()
                    If IsKeyValid(key, type) Then
                        lic = New UltimateLicense(Me, key)
                    End If
                End If
            End If
        End If
        Return lic
    End Function
End Class

Public Class UltimateLicense : Inherits License

    Private owner As UltimateLicenseProvider
    ''' <summary>
    ''' LicenseKey returns this value, which for runtime licenses is a fixed description rather than
    ''' a key read from the file.
    ''' </summary>
    Private key As String

    Public Sub New(ByVal owner As UltimateLicenseProvider, ByVal key As String)
        Me.owner = owner
        Me.key = key
    End Sub

    Public Overrides ReadOnly Property LicenseKey() As String
        Get
            Return key
        End Get
    End Property
    Public Overrides Sub Dispose()
    End Sub
End Class
