''' <summary>
''' A connection of a node, leading to the node of a row that points to it.
''' </summary>
Public Class ConnectionModel
    Public Property Target As NodeModel
End Class
