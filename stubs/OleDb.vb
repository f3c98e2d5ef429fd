' Stand-in for System.Data.OleDb off Windows, where the Jet 4.0 provider does not exist: only the
' members GetDataFromExcel calls, reading the workbook through ExcelDataReader.
Imports System.Data
Imports System.Data.Common
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports ExcelDataReader

Namespace Global.System.Data.OleDb

    Public Class OleDbConnection
        Implements IDisposable
        Private ReadOnly _connectionString As String

        Public Sub New(ByVal connectionString As String)
            _connectionString = connectionString
        End Sub

        ''' <summary>
        ''' The workbook named by the connection string's Data Source.
        ''' </summary>
        Public ReadOnly Property DataSource As String
            Get
                Dim builder As New DbConnectionStringBuilder()
                builder.ConnectionString = _connectionString
                Return builder("Data Source").ToString
            End Get
        End Property

        Public Sub Open()
            If Not File.Exists(DataSource) Then Throw New FileNotFoundException("The workbook cannot be found.", DataSource)
        End Sub

        Public Sub Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub
    End Class

    Public Class OleDbCommand
        Public Property CommandText As String
        Public Property Connection As OleDbConnection

        Public Sub New(ByVal cmdText As String, ByVal connection As OleDbConnection)
            CommandText = cmdText
            Me.Connection = connection
        End Sub
    End Class

    Public Class OleDbDataAdapter
        Public Property SelectCommand As OleDbCommand

        ''' <summary>
        ''' Puts the sheet named in the query as [Name$] into one table; the first row gives the
        ''' column names, empty cells are DBNull.
        ''' </summary>
        Public Function Fill(ByVal dataSet As DataSet) As Integer
            Encoding.RegisterProvider(CodePagesEncodingProvider.Instance)
            Dim sheet As String = Regex.Match(SelectCommand.CommandText, "\[(.+)\$\]").Groups(1).Value
            Using stream As FileStream = File.OpenRead(SelectCommand.Connection.DataSource)
                Using reader As IExcelDataReader = ExcelReaderFactory.CreateReader(stream)
                    While reader.Name <> sheet
                        If Not reader.NextResult() Then Throw New ArgumentException("The sheet " & sheet & " cannot be found.")
                    End While

                    Dim rows As New List(Of Object())
                    While reader.Read()
                        Dim values(reader.FieldCount - 1) As Object
                        reader.GetValues(values)
                        rows.Add(values)
                    End While

                    Dim table As DataTable = dataSet.Tables.Add("Table")
                    If rows.Count = 0 Then Return 0
                    For i As Integer = 0 To rows(0).Length - 1
                        ' A column takes the type of its first value, as the provider guesses it.
                        Dim column As Integer = i
                        Dim first As Object = rows.Skip(1).Select(Function(r) r(column)).FirstOrDefault(Function(v) v IsNot Nothing)
                        Dim name As String = If(rows(0)(i) Is Nothing, "F" & (i + 1), rows(0)(i).ToString)
                        table.Columns.Add(name, If(first Is Nothing, GetType(String), first.GetType))
                    Next
                    For Each values As Object() In rows.Skip(1)
                        table.Rows.Add(values.Select(Function(v) If(v, DBNull.Value)).ToArray)
                    Next
                    Return table.Rows.Count
                End Using
            End Using
        End Function
    End Class

End Namespace
