' Builds a node graph from the Tabelle1 sheet of Network.xls. The constructor reads the sheet
' through the Jet OLE DB provider, creates one NodeModel per row, and only then links the nodes,
' because each connection target is looked up by ID among the nodes already built. A failed read
' is caught in GetDataFromExcel, kept in m_ReadError and rethrown by the constructor as an
' IOException.
Imports System.Collections.ObjectModel
Imports System.Data.OleDb
Imports System.IO
Imports System.Data
Imports System.Data.Common
Public Class SimpleGraphData

    Private m_Nodes As ObservableCollection(Of NodeModel)
    ''' <summary>
    ''' Set only by GetDataFromExcel when reading fails; the constructor passes it on as the inner
    ''' exception.
    ''' </summary>
    Private m_ReadError As Exception

    ''' <summary>
    ''' A collection of nodes.
    ''' </summary>
    Public Property Nodes() As ObservableCollection(Of NodeModel)
        Get
            Return Me.m_Nodes
        End Get
        Set(ByVal value As ObservableCollection(Of NodeModel))
            Me.m_Nodes = value
        End Set
    End Property


    Public Sub New()
        Nodes = New ObservableCollection(Of NodeModel)

        ' Path follows the working directory, not the executable's folder; only the first table is
        ' used. A workbook that cannot be read stops the load with the cause the read met.
        Dim workbook As DataSet = GetDataFromExcel(System.IO.Directory.GetCurrentDirectory() + "/Network.xls")
        If workbook Is Nothing Then Throw New IOException("Network.xls cannot be read.", m_ReadError)
        Dim data As DataTable = workbook.Tables(0)


        For Each dr As DataRow In data.Rows

            Dim n As New NodeModel
            n.ID = Convert.ToInt32(dr.Item("MainID"))
            ' Empty cells arrive as DBNull, whose ToString gives an empty string, so caption and
            ' tooltip are never Nothing here.
            n.NodeCaption = dr.Item("Description1").ToString

            n.ToolTip = dr.Item("Description2").ToString
            n.NodeLevel = Convert.ToInt32(dr.Item("Direction"))
            Nodes.Add(n)

        Next

        For Each n As NodeModel In Nodes
            n = getSubNodes(n, data, Nodes)
        Next
    End Sub

    ''' <summary>
    ''' Linear scan where duplicate IDs resolve to the earliest row; returns Nothing when no node
    ''' matches, leaving that connection's Target empty.
    ''' </summary>
    Private Function getNodeByID(ID As Integer, nodes As ObservableCollection(Of NodeModel)) As NodeModel

        For Each n As NodeModel In nodes
            If n.ID = ID Then Return n
        Next
        Return Nothing

    End Function

    Private Function getSubNodes(n As NodeModel, data As DataTable, nodes As ObservableCollection(Of NodeModel)) As NodeModel
        ' Rows whose deID equals this node's ID define its connections: for node 3 the filter is
        ' "deID = 3", and each matching row links to the node with that row's MainID. Without
        ' matches, Connections stays Nothing.
        Dim rRows() As DataRow = data.Select("deID = " & n.ID.ToString)
        If rRows.Length > 0 Then

            n.Connections = New ObservableCollection(Of ConnectionModel)
            For Each dr As DataRow In rRows
                Dim c As New ConnectionModel
                c.Target = getNodeByID(dr.Item("MainID"), nodes)
                n.Connections.Add(c)
            Next
        End If
        Return n
    End Function


    Public Function GetDataFromExcel(ByVal FileName As String) As DataSet
        Try
            ' To read .xls 
            Dim mConnectionString As String
            mConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & FileName + "; Extended Properties=Excel 8.0;"

            Using mExcelCon = New OleDbConnection(mConnectionString)
                mExcelCon.Open()
                Dim mExcelCmd As New OleDbCommand("select * from [Tabelle1$]", mExcelCon)
                Dim mExcelAdp As New OleDbDataAdapter
                mExcelAdp.SelectCommand = mExcelCmd
                Dim mExcelDs As New DataSet()
                mExcelAdp.Fill(mExcelDs)
                mExcelCon.Close()
                Return mExcelDs
            End Using

        Catch ex As Exception
            m_ReadError = ex
            Return Nothing
        End Try
    End Function

End Class
