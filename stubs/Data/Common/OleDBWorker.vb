' Stand-in for the framework's GallaTor.Data.Common.OleDBWorker (ad-hoc OLE DB sources). The Jet
' and ACE providers are Windows-only: on an Excel connection string (Provider Microsoft.Jet.OLEDB or
' Microsoft.ACE.OLEDB, Extended Properties "Excel …") the query SELECT * FROM [Sheet$] is answered
' by reading the workbook with ExcelDataReader, first row as column names (HDR=Yes), values as text
' (IMEX=1). A missing workbook or sheet fails as with the provider, with a DbException.
Imports System.Data.Common
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports ExcelDataReader

Namespace GallaTor.Data.Common
    Public MustInherit Class OleDBWorker
        Inherits DBWorker

        Private Shared ReadOnly SheetQuery As New Regex("^\s*SELECT\s+\*\s+FROM\s+\[(?<sheet>[^\]]+)\$\]\s*;?\s*$", RegexOptions.IgnoreCase)

        Shared Sub New()
            ' .xls workbooks carry their text in Windows code pages.
            Encoding.RegisterProvider(CodePagesEncodingProvider.Instance)
        End Sub

        Protected Sub New(sCnxString As String, sDatabaseName As String, schema As String)
            MyBase.New(sCnxString, sDatabaseName, schema)
        End Sub

        ''' <summary>"Provider=provider;Data Source=dataSource" followed by extraText as given.</summary>
        Public Shared Function BuildConnectionString(provider As String, dataSource As String, extraText As String) As String
            Return "Provider=" & provider & ";Data Source=" & dataSource & extraText
        End Function

        Protected Overrides Function QueryTable(commandType As CommandType, commandText As String, parameters As DbParameter()) As DataTable
            Dim source As New DbConnectionStringBuilder() With {.ConnectionString = ChaineConnexion}
            Dim provider = If(source.ContainsKey("Provider"), CStr(source("Provider")), "")
            Dim properties = If(source.ContainsKey("Extended Properties"), CStr(source("Extended Properties")), "")
            Dim query = SheetQuery.Match(commandText)
            Dim isExcel = (provider.StartsWith("Microsoft.Jet.OLEDB", StringComparison.OrdinalIgnoreCase) OrElse provider.StartsWith("Microsoft.ACE.OLEDB", StringComparison.OrdinalIgnoreCase)) _
                          AndAlso properties.StartsWith("Excel", StringComparison.OrdinalIgnoreCase)
            If Not isExcel OrElse commandType <> CommandType.Text OrElse Not query.Success Then Return MyBase.QueryTable(commandType, commandText, parameters)
            Return ReadSheet(CStr(source("Data Source")), query.Groups("sheet").Value)
        End Function

        Private Shared Function ReadSheet(fileName As String, sheetName As String) As DataTable
            If Not File.Exists(fileName) Then Throw New ExcelSourceException("Classeur introuvable : " & fileName)
            Using stream = File.OpenRead(fileName), reader = ExcelReaderFactory.CreateReader(stream)
                Do
                    If String.Equals(reader.Name, sheetName, StringComparison.OrdinalIgnoreCase) Then Return ReadRows(reader)
                Loop While reader.NextResult()
            End Using
            Throw New ExcelSourceException("Feuille introuvable : " & sheetName)
        End Function

        ''' <summary>The first row names the columns (an empty header is named F1, F2, … as by the provider).</summary>
        Private Shared Function ReadRows(reader As IExcelDataReader) As DataTable
            Dim table As New DataTable()
            If Not reader.Read() Then Return table
            For i = 0 To reader.FieldCount - 1
                Dim name = Convert.ToString(reader.GetValue(i), CultureInfo.InvariantCulture)
                table.Columns.Add(If(String.IsNullOrWhiteSpace(name), "F" & (i + 1), name), GetType(String))
            Next
            While reader.Read()
                Dim row = table.NewRow()
                For i = 0 To table.Columns.Count - 1
                    Dim value = reader.GetValue(i)
                    row(i) = If(value Is Nothing, DBNull.Value, CObj(Convert.ToString(value, CultureInfo.InvariantCulture)))
                Next
                table.Rows.Add(row)
            End While
            Return table
        End Function

        Private NotInheritable Class ExcelSourceException
            Inherits DbException

            Public Sub New(message As String)
                MyBase.New(message)
            End Sub
        End Class

    End Class
End Namespace
