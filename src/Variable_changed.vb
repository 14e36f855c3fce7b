''' <summary>
''' Stores one integer and raises a shared event on every set.
''' </summary>
Public Class Variable_changed

    Private mValue As Int32

    ''' <summary>
    ''' Shared, so handlers hear changes from every instance.
    ''' </summary>
    Public Shared Event VariableChanged(ByVal mvalue As Int32)

    Public Property Variable() As Int32
        Get
            Return mValue
        End Get
        Set(ByVal value As Int32)
            mValue = value
            RaiseEvent VariableChanged(mValue)
        End Set
    End Property


End Class
