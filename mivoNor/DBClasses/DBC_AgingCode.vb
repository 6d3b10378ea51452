' Base class for an aging-code record that holds a single AgingFactor and converts it to and from
' webApi.AgingCode. The shared SetAPIModel overloads fill an AgingCode through its setters, so the
' factor notifies only when it changes.
Imports mivoNor.webApi

Namespace DBClasses
Public MustInherit Class DBC_AgingCode
    Inherits IQItem

    ''' <summary>
    ''' Defaults to 0.0 because the empty constructor sets nothing.
    ''' </summary>
    Private _AgingFactor As Double

    Protected Sub New()
    End Sub

    Public Property AgingFactor() As Double

        Get

            Return _AgingFactor
        End Get
        Set(ByVal Value As Double)


            ' Any Double is accepted. NaN never equals itself, so assigning NaN raises
            ' PropertyChanged every time, even when the stored value is already NaN.
            If _AgingFactor <> Value Then
                _AgingFactor = Value
                OnPropertyChanged("AgingFactor")
            End If
        End Set
    End Property


    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '' Public Methods
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

    Public Function GetAPIModel() As webApi.AgingCode
        Dim retModel As New webApi.AgingCode
        retModel.id = Me.ID
        retModel.agingFactor = Me.AgingFactor
        Return retModel
    End Function

    Public Shared Function SetAPIModel(api As webApi.AgingCode) As AgingCode
        Dim retItm As New AgingCode
        Return SetAPIModel(api, retItm)
    End Function

    ''' <summary>
    ''' ID is set first, then the factor.
    ''' </summary>
    Public Shared Function SetAPIModel(api As webApi.AgingCode, itm As AgingCode) As AgingCode
        itm.ID = api.id
        itm.AgingFactor = api.agingFactor
        Return itm
    End Function


    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '' Collection Class
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public MustInherit Class Collection
        Inherits IQItem.Collection(Of AgingCode)

        '''''''''''''''''''''''''''''''''''''''''''''''''

        Protected Sub New()
            MyBase.New()
        End Sub
    End Class

End Class
End Namespace
