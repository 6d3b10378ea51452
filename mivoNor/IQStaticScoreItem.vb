''' <summary>
''' A static item that carries a Score, as the crown and life expectancy lists do.
''' </summary>
Public MustInherit Class IQStaticScoreItem
    Inherits IQStaticItem

    Private _Score As Double
    Public Property Score As Double
        Get
            Return _Score
        End Get
        Set(value As Double)
            If _Score = value Then Exit Property
            _Score = value
            OnPropertyChanged("Score")
        End Set
    End Property

End Class
