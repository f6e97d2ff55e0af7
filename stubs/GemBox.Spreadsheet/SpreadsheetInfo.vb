' Stand-in for GemBox.Spreadsheet, which no registry here serves: only the members that
' MED_Datalogger.XlsxAndCsvExport.vb and MED_Datalogger.PdfExportAndFirmware.vb call. The .xlsx
' files are written by ClosedXML and the .pdf files by PdfPig (see ExcelFile.vb).

''' <summary>
''' Licence of the library. The first key set stays; a later one is ignored. Only the published
''' free key is known here, with its limit of 150 rows a sheet; with any other key, or none,
''' ExcelFile.Save refuses to write.
''' </summary>
Public NotInheritable Class SpreadsheetInfo

    Friend Const FreeKey As String = "FREE-LIMITED-KEY"
    Friend Const FreeRowLimit As Integer = 150

    Friend Shared Property LicenseKey As String

    Public Shared Sub SetLicense(productKey As String)
        If LicenseKey Is Nothing Then LicenseKey = productKey
    End Sub

End Class

''' <summary>
''' Thrown by Save when a sheet passes the row limit of the free key.
''' </summary>
Public Class FreeLimitReachedException
    Inherits Exception

    Public Sub New(message As String)
        MyBase.New(message)
    End Sub

End Class
