Imports System.Collections.ObjectModel
Imports System.IO
Imports Xunit

''' <summary>
''' Checks that SimpleGraphData builds its nodes and connections from the workbook in the working
''' directory and what happens when the workbook is missing. It also checks which NodeModel
''' assignments raise PropertyChanged. The constructor resets the working directory, because the
''' first test moves it to a temporary folder.
''' </summary>
Public Class JobTests

    ' The program reads Network.xls from its working directory; the build copies it next to the tests.
    Public Sub New()
        ' xUnit builds a new instance for each test, so this runs before every test.
        Directory.SetCurrentDirectory(AppContext.BaseDirectory)
    End Sub

    <Fact>
    Public Sub LoadsTheNetworkFromTheWorkingDirectory()
        Dim graph As New SimpleGraphData()

        Assert.Equal({1, 2, 3, 4, 5, 6}, graph.Nodes.Select(Function(n) n.ID))
        ' Index 2 is the third node, ID 3 by the order asserted above.
        Dim beta As NodeModel = graph.Nodes(2)
        Assert.Equal("Beta", beta.NodeCaption)
        Assert.Equal("Second branch under Root", beta.ToolTip)
        Assert.Equal(1, beta.NodeLevel)
        Assert.Equal({graph.Nodes(1), graph.Nodes(2)}, graph.Nodes(0).Connections.Select(Function(c) c.Target))
        Assert.Equal({graph.Nodes(4), graph.Nodes(5)}, beta.Connections.Select(Function(c) c.Target))
        ' Node 4 has no connections, and its Connections stays Nothing rather than an empty
        ' collection.
        Assert.Null(graph.Nodes(3).Connections)

        ' Without the workbook the load stops with the cause the read met, not a null reference.
        Directory.SetCurrentDirectory(Directory.CreateTempSubdirectory().FullName)
        Assert.NotNull(Assert.Throws(Of IOException)(Function() New SimpleGraphData()).InnerException)
    End Sub

    <Fact>
    Public Sub MissingWorkbookGivesNothing()
        Assert.Null(New SimpleGraphData().GetDataFromExcel(Path.Combine(AppContext.BaseDirectory, "Missing.xls")))
    End Sub

    <Fact>
    Public Sub SettersRaiseByTheRulesOfTheirComments()
        Dim node As New NodeModel With {.NodeCaption = "Root", .ToolTip = "", .NodeLevel = 1, .Connections = New ObservableCollection(Of ConnectionModel)}
        Dim raised As New List(Of String)
        AddHandler node.PropertyChanged, Sub(sender, e) raised.Add(e.PropertyName)

        node.NodeCaption = "Root"
        ' Assigning Nothing over an empty ToolTip is expected to count as no change.
        node.ToolTip = Nothing
        node.Connections = node.Connections
        Assert.Empty(raised)

        ' Unlike the assignments above, setting NodeLevel to its current value still raises.
        node.NodeLevel = 1
        node.NodeCaption = "Top"
        node.Connections = New ObservableCollection(Of ConnectionModel)
        Assert.Equal({"NodeLevel", "NodeCaption", "Connections"}, raised)
    End Sub

End Class
