' Holds one graph node's bindable data (ID, caption, tooltip, level and outgoing connections) and
' raises PropertyChanged on assignment so bound views refresh. Caption, tooltip and connections
' notify only when the value differs, while ID and level notify on every set.
Imports System.Collections.ObjectModel
Imports System.ComponentModel

Public Class NodeModel
    Implements INotifyPropertyChanged

    Private _nodeCaption As String
    Public Property NodeCaption() As String
        Get
            Return _nodeCaption
        End Get
        Set(ByVal value As String)
            ' VB string comparison treats Nothing and an empty string as equal, so switching
            ' between them raises no notification.
            If value <> _nodeCaption Then
                _nodeCaption = value
                NotifyPropertyUpdated("NodeCaption")
            End If
        End Set
    End Property

    Private _nodeLevel As Integer
    Public Property NodeLevel() As Integer
        Get
            Return _nodeLevel
        End Get
        Set(ByVal value As Integer)
            ' Level has no equality check, so assigning the same number still raises a
            ' notification.
            _nodeLevel = value
            NotifyPropertyUpdated("NodeLevel")
        End Set
    End Property

    Private _toolTip As String
    Public Property ToolTip() As String
        Get
            Return _toolTip
        End Get
        Set(ByVal value As String)
            If value <> _toolTip Then
                _toolTip = value
                NotifyPropertyUpdated("ToolTip")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Stays Nothing until a collection is assigned, so consumers must allow for a node without
    ''' connections.
    ''' </summary>
    Private _connections As ObservableCollection(Of ConnectionModel)
    Public Property Connections() As ObservableCollection(Of ConnectionModel)
        Get
            Return _connections
        End Get
        Set(ByVal value As ObservableCollection(Of ConnectionModel))
            ' Compares references, so a different collection holding the same items still
            ' notifies.
            If value IsNot Connections Then
                _connections = value
                NotifyPropertyUpdated("Connections")
            End If
        End Set
    End Property

    Private _id As Integer
    Public Property ID As Integer
        Get
            Return _id
        End Get
        Set(ByVal value As Integer)
            _id = value
            NotifyPropertyUpdated("ID")
        End Set
    End Property

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    Protected Overridable Sub NotifyPropertyUpdated(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub
End Class
