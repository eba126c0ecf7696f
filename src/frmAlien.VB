Namespace Alien
''' <summary>
''' Clase que encapsula el formulario principal.
''' </summary>
''' <remarks></remarks>
Partial Public Class frmAlien

    ''' <summary>
    ''' Método de construcción
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

End Class
End Namespace
