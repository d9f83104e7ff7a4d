' Exception raised by the layout wrappers, for example by GroupComboBox when the group detail view
' is not current; each constructor passes straight through to ApplicationException.
Option Explicit On
Option Strict On
Public Class clsLayoutControlsException
    Inherits ApplicationException

#Region " Constructors "

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(ByVal message As String, ByVal inner As Exception)
        MyBase.New(message, inner)
    End Sub

#End Region ' Constructors

End Class
