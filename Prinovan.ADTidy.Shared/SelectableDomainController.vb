' Pairs a domain controller name with a checked flag for a selectable list. Each setter raises
' PropertyChanged through OnPropertyChanged with that property's name, even when the new value
' equals the old.
Imports System.ComponentModel

Public Class SelectableDomainController
    Implements INotifyPropertyChanged

    Public Sub New()

    End Sub

    Public Property Name As String
        Get
            Return _Name
        End Get
        Set(value As String)
            _Name = value
            OnPropertyChanged("Name")
        End Set
    End Property

    Public Property IsChecked As Boolean
        Get
            Return _IsChecked
        End Get
        Set(value As Boolean)
            _IsChecked = value
            OnPropertyChanged("IsChecked")
        End Set
    End Property

    Private Sub OnPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

    ''' <summary>
    ''' Name starts as an empty string rather than null.
    ''' </summary>
    Private _Name As String = String.Empty
    Private _IsChecked As Boolean

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
End Class
