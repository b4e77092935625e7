' Stand-in for PmsEssReportNet.dll, the maker's report library, which is not in the repository.
' Only AutoReportAccSetting.SaveSettings: it saves the auto-report setting into
' OPERATION\AutoReport\SaleReportBillCopyByProductDatewise_Weekly.xml under the startup folder,
' the file FrmUpload.loadReportName reads back (nodes SettingName and ReportName).
Imports System.IO
Imports System.Xml

Namespace Global.PmsEssReportNet

    Public Class AutoReportAccSetting

        ''' <summary>Saves the setting and report names (the connection string names the company database; it is not stored).</summary>
        Public Sub SaveSettings(ByVal connString As String, ByVal settingName As String, ByVal reportName As String)
            Dim folder As String = Path.Combine(Application.StartupPath, "OPERATION", "AutoReport")
            Directory.CreateDirectory(folder)
            Dim doc As New XmlDocument()
            Dim root = doc.AppendChild(doc.CreateElement("AutoReportSetting"))
            root.AppendChild(doc.CreateElement("SettingName")).InnerText = settingName
            root.AppendChild(doc.CreateElement("ReportName")).InnerText = reportName
            doc.Save(Path.Combine(folder, "SaleReportBillCopyByProductDatewise_Weekly.xml"))
        End Sub

    End Class

End Namespace
