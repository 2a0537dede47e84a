Public Enum ApplicationEnum
    GTSKPrinting
    TSKPhoto
End Enum

''' <summary>
''' The product's applications: each one's display name, from G7Path\GPLApplication.INI
''' ([Applications] name of the ApplicationEnum value=display name), and its icon, embedded in
''' this library as &lt;name of the value&gt;.ico; the product's copyright line ([Product]
''' Copyright).
''' </summary>
Public Class GGPLApplication

    Private ReadOnly m_Config As New GBasic.GConfig

    Public Function Init() As Boolean
        Dim GB As GBasic.GGBasic = (New GBasic.GBGlobal).GB
        Return m_Config.Init(GB.ConcatDirectoryFile(GB.G7Path, "GPLApplication.INI"))
    End Function

    Public Function GetApplicationName(ByVal App As ApplicationEnum) As String
        Dim Name As String = ""
        m_Config.ReadString("Applications", App.ToString(), App.ToString(), Name, False)
        Return Name
    End Function

    Public Function GetCopyright() As String
        Dim Copyright As String = ""
        m_Config.ReadString("Product", "Copyright", "", Copyright, False)
        Return Copyright
    End Function

    Public Function GetApplicationIcon(ByVal App As ApplicationEnum) As System.Drawing.Icon
        Using s As System.IO.Stream = GetType(GGPLApplication).Assembly.GetManifestResourceStream(App.ToString() & ".ico")
            Return New System.Drawing.Icon(s)
        End Using
    End Function

End Class
